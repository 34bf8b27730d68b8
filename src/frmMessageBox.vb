''' <summary>
''' The message dialog that mdlMain.pubMessageBox fills and shows. Each button closes it with its
''' own DialogResult, which pubMessageBox returns as OK, Yes or No.
''' </summary>
Public Class frmMessageBox

End Class
