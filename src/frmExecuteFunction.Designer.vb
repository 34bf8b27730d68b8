<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmExecuteFunction
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmExecuteFunction))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.bgWorker = New System.ComponentModel.BackgroundWorker()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.lblBytes = New System.Windows.Forms.Label()
        Me.pgbBytes = New System.Windows.Forms.ProgressBar()
        Me.lblFiles = New System.Windows.Forms.Label()
        Me.pgbFiles = New System.Windows.Forms.ProgressBar()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.lblStartMessage = New System.Windows.Forms.Label()
        Me.cmdStop = New System.Windows.Forms.Button()
        Me.cmdStart = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.Panel1.Controls.Add(Me.LinkLabel1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(5, 5)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Padding = New System.Windows.Forms.Padding(5)
        Me.Panel1.Size = New System.Drawing.Size(353, 24)
        Me.Panel1.TabIndex = 8
        '
        'LinkLabel1
        '
        Me.LinkLabel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LinkLabel1.Location = New System.Drawing.Point(5, 5)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(343, 14)
        Me.LinkLabel1.TabIndex = 5
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "https://www.vendor.example/"
        Me.LinkLabel1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Timer1
        '
        '
        'bgWorker
        '
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.White
        Me.Panel2.Controls.Add(Me.cmdCancel)
        Me.Panel2.Controls.Add(Me.lblBytes)
        Me.Panel2.Controls.Add(Me.pgbBytes)
        Me.Panel2.Controls.Add(Me.lblFiles)
        Me.Panel2.Controls.Add(Me.pgbFiles)
        Me.Panel2.Controls.Add(Me.lblMessage)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(5, 29)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(353, 163)
        Me.Panel2.TabIndex = 11
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.Color.WhiteSmoke
        Me.cmdCancel.Location = New System.Drawing.Point(136, 116)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(79, 32)
        Me.cmdCancel.TabIndex = 13
        Me.cmdCancel.Text = "Button1"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'lblBytes
        '
        Me.lblBytes.Location = New System.Drawing.Point(8, 93)
        Me.lblBytes.Name = "lblBytes"
        Me.lblBytes.Size = New System.Drawing.Size(336, 19)
        Me.lblBytes.TabIndex = 12
        Me.lblBytes.Text = "Label3"
        Me.lblBytes.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pgbBytes
        '
        Me.pgbBytes.ForeColor = System.Drawing.Color.ForestGreen
        Me.pgbBytes.Location = New System.Drawing.Point(8, 69)
        Me.pgbBytes.Name = "pgbBytes"
        Me.pgbBytes.Size = New System.Drawing.Size(336, 21)
        Me.pgbBytes.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.pgbBytes.TabIndex = 11
        '
        'lblFiles
        '
        Me.lblFiles.Location = New System.Drawing.Point(8, 47)
        Me.lblFiles.Name = "lblFiles"
        Me.lblFiles.Size = New System.Drawing.Size(336, 19)
        Me.lblFiles.TabIndex = 10
        Me.lblFiles.Text = "Label2"
        Me.lblFiles.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pgbFiles
        '
        Me.pgbFiles.ForeColor = System.Drawing.Color.ForestGreen
        Me.pgbFiles.Location = New System.Drawing.Point(8, 25)
        Me.pgbFiles.Name = "pgbFiles"
        Me.pgbFiles.Size = New System.Drawing.Size(336, 21)
        Me.pgbFiles.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.pgbFiles.TabIndex = 9
        '
        'lblMessage
        '
        Me.lblMessage.Location = New System.Drawing.Point(8, 3)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(336, 24)
        Me.lblMessage.TabIndex = 8
        Me.lblMessage.Text = "Label1"
        Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.White
        Me.Panel3.Controls.Add(Me.lblStartMessage)
        Me.Panel3.Controls.Add(Me.cmdStop)
        Me.Panel3.Controls.Add(Me.cmdStart)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(5, 29)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(353, 160)
        Me.Panel3.TabIndex = 12
        '
        'lblStartMessage
        '
        Me.lblStartMessage.BackColor = System.Drawing.Color.WhiteSmoke
        Me.lblStartMessage.Location = New System.Drawing.Point(45, 35)
        Me.lblStartMessage.Name = "lblStartMessage"
        Me.lblStartMessage.Size = New System.Drawing.Size(262, 51)
        Me.lblStartMessage.TabIndex = 11
        Me.lblStartMessage.Text = "Label2"
        Me.lblStartMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdStop
        '
        Me.cmdStop.BackColor = System.Drawing.Color.WhiteSmoke
        Me.cmdStop.Location = New System.Drawing.Point(190, 114)
        Me.cmdStop.Name = "cmdStop"
        Me.cmdStop.Size = New System.Drawing.Size(79, 32)
        Me.cmdStop.TabIndex = 15
        Me.cmdStop.Text = "Button3"
        Me.cmdStop.UseVisualStyleBackColor = False
        '
        'cmdStart
        '
        Me.cmdStart.BackColor = System.Drawing.Color.WhiteSmoke
        Me.cmdStart.Location = New System.Drawing.Point(86, 114)
        Me.cmdStart.Name = "cmdStart"
        Me.cmdStart.Size = New System.Drawing.Size(79, 32)
        Me.cmdStart.TabIndex = 14
        Me.cmdStart.Text = "Button2"
        Me.cmdStart.UseVisualStyleBackColor = False
        '
        'frmExecuteFunction
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(363, 197)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(-100, -100)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmExecuteFunction"
        Me.Padding = New System.Windows.Forms.Padding(5)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ELVITRO - MTP"
        Me.TopMost = True
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents bgWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lblBytes As System.Windows.Forms.Label
    Friend WithEvents pgbBytes As System.Windows.Forms.ProgressBar
    Friend WithEvents lblFiles As System.Windows.Forms.Label
    Friend WithEvents pgbFiles As System.Windows.Forms.ProgressBar
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents lblStartMessage As System.Windows.Forms.Label
    Friend WithEvents cmdStop As System.Windows.Forms.Button
    Friend WithEvents cmdStart As System.Windows.Forms.Button
End Class
