''' <summary>
''' Runs as the program's entry point: splits the raw command line into arguments, then picks out a
''' required mode switch, a required device switch, an additional-input switch (required except in
''' RM mode) and optional display, abort and overwrite flags. It passes them to frmExecuteFunction
''' and waits until that form is disposed. Errors found while parsing are raised as exceptions and
''' shown through pubMessageBox. The module also holds shared helpers: a message dialog built on
''' frmMessageBox, splitting a path at its last backslash, dropping a trailing backslash, and
''' expanding name and date placeholders in a destination name.
''' </summary>
Public Module mdlMain

    Public Enum PUB_EXIT_CODE
        mCancel = -1
        mSuccess = 0
        mParameterError = 1
        mOpenError = 2
        mNotExistError = 3
        mSameFileExistError = 4
        mUnexpectedError = 99
    End Enum

    Public Sub Main()
        ' ===== 終了コードは一単位で設定
        Environment.ExitCode = PUB_EXIT_CODE.mUnexpectedError

        ' The appended space makes the loop below close the last token, since a token is only
        ' added when a space follows it.
        Dim mstrCommand As String = Environment.CommandLine.TrimEnd + Chr(32)
        Dim mcolArgument As New List(Of String)
        Dim mbooIsParameter As Boolean = False
        Dim mbooIsQuotation As Boolean = False
        Dim mstrParameter As String = ""
        Dim mstrChar As String
        Dim mintIdx As Integer
        Dim mstrMode As String = ""
        Dim mstrDevicePath As String = ""
        Dim mstrAdditional As String = ""
        Dim mbooInteractive As Boolean = False
        Dim mbooVisible As Boolean = False
        Dim mbooAbortable As Boolean = False
        Dim mbooOverwrite As Boolean = False

        Try
            ' ===== 分割
            Do While mstrCommand.Length <> 0
                ' Scans one character at a time: spaces end a token only outside quotes, and each
                ' quote toggles quoting without being kept. For example, ab"c d"e gives the single
                ' argument abc de.
                mstrChar = mstrCommand.Substring(0, 1)

                ' パラメーター取込中か
                If mbooIsParameter Then

                    ' ダブルクォーテーション囲いか
                    If mbooIsQuotation Then

                        ' 半角スペースなら取り込み
                        If mstrChar.Equals(Chr(32)) Then
                            mstrParameter += mstrChar

                            ' ダブルクォーテーションならダブルクォーテーション囲い解除
                        ElseIf mstrChar.Equals(Chr(34)) Then

                            mbooIsQuotation = False

                            ' 上記以外なら取り込み
                        Else
                            mstrParameter += mstrChar
                        End If

                    Else
                        ' 半角スペースならパラメーターの終了
                        If mstrChar.Equals(Chr(32)) Then
                            ' The first token is the program path taken from
                            ' Environment.CommandLine; it stays in the list and is passed over
                            ' only because it matches none of the switches.
                            mcolArgument.Add(mstrParameter.TrimEnd)
                            mstrParameter = ""
                            mbooIsParameter = False

                            ' ダブルクォーテーション囲い開始
                        ElseIf mstrChar.Equals(Chr(34)) Then
                            mbooIsQuotation = True

                            ' 上記以外なら取り込み
                        Else
                            mstrParameter += mstrChar
                        End If
                    End If

                Else
                    ' パラメーターの取り込み開始
                    If Not mstrChar.Equals(Chr(32)) Then
                        ' ダブルクォーテーション開始
                        If mstrChar.Equals(Chr(34)) Then
                            mbooIsParameter = True
                            mbooIsQuotation = True
                        Else
                            mbooIsParameter = True
                            mbooIsQuotation = False
                            mstrParameter += mstrChar
                        End If
                    End If
                End If

                mstrCommand = mstrCommand.Substring(1)
            Loop

            ' ===== 処理モード取得
            mstrParameter = ""
            ' Each switch search keeps the loop index after Exit For, so RemoveAt afterwards drops
            ' the matched argument and later scans never see it again. If nothing matches, the
            ' value is reset to empty and the parameter error is raised.
            For mintIdx = 0 To mcolArgument.Count - 1
                mstrParameter = mcolArgument.Item(mintIdx).ToUpper
                Select Case mstrParameter
                    Case "/C:GL", "/C:DL", "/C:UL", _
                         "/C:RM", "/C:RN", "/C:CF"
                        Exit For
                    Case Else
                        mstrParameter = ""
                End Select
            Next
            If mstrParameter.Equals(String.Empty) Then
                Environment.ExitCode = PUB_EXIT_CODE.mParameterError
                Throw New Exception(My.Resources.R1001)
            End If
            mstrMode = mstrParameter.Substring(3).ToUpper
            mcolArgument.RemoveAt(mintIdx)

            ' ===== デバイスパス取得
            mstrParameter = ""
            For mintIdx = 0 To mcolArgument.Count - 1
                mstrParameter = mcolArgument.Item(mintIdx)
                ' Only the first five characters are compared, so "/D:PC" followed by anything
                ' counts as the device switch.
                Select Case 5 <= mstrParameter.Length
                    Case True
                        If mstrParameter.Substring(0, 5).ToUpper.Equals("/D:PC") Then
                            Exit For
                        Else
                            mstrParameter = ""
                        End If
                    Case Else
                        mstrParameter = ""
                End Select
            Next
            If mstrParameter.Equals(String.Empty) Then
                Environment.ExitCode = PUB_EXIT_CODE.mParameterError
                Throw New Exception(My.Resources.R1001)
            End If
            ' "/D:PC" leaves "PC" (length 2) and becomes an empty path; "/D:PC:\dir" leaves
            ' "PC:\dir", and cutting three more characters gives "\dir".
            mstrDevicePath = mstrParameter.Substring(3)
            If mstrDevicePath.Length = 2 Then
                mstrDevicePath = ""
            Else
                mstrDevicePath = mstrDevicePath.Substring(3)
            End If
            mcolArgument.RemoveAt(mintIdx)

            ' ===== 追加入力取得
            If mstrMode.Equals("RM") Then
                mstrAdditional = ""
            Else
                mstrParameter = ""
                For mintIdx = 0 To mcolArgument.Count - 1
                    mstrParameter = mcolArgument.Item(mintIdx)
                    Select Case 3 <= mstrParameter.Length
                        Case True
                            If mstrParameter.Substring(0, 3).ToUpper.Equals("/A:") Then
                                Exit For
                            Else
                                mstrParameter = ""
                            End If
                        Case Else
                            mstrParameter = ""
                    End Select
                Next
                ' Only a missing "/A:" stops the run; a bare "/A:" passes and leaves
                ' mstrAdditional empty.
                If mstrParameter.Equals(String.Empty) AndAlso mstrParameter.Length <= 3 Then
                    Environment.ExitCode = PUB_EXIT_CODE.mParameterError
                    Throw New Exception(My.Resources.R1001)
                End If
                mstrAdditional = mstrParameter.Substring(3)
                mcolArgument.RemoveAt(mintIdx)
            End If

            ' ===== 表示非表示
            For mintIdx = 0 To mcolArgument.Count - 1
                mstrParameter = mcolArgument.Item(mintIdx)
                If 2 <= mstrParameter.Length Then
                    If mstrParameter.Substring(0, 2).ToUpper.Equals("/P") Then
                        mbooVisible = True
                        Exit For
                    End If
                End If
            Next
            ' 一括設定(2017.08.17)
            For mintIdx = 0 To mcolArgument.Count - 1
                mstrParameter = mcolArgument.Item(mintIdx)
                If 2 <= mstrParameter.Length Then
                    ' /M turns on both visibility and interactive mode; interactive is passed on
                    ' in inverted form as mdlbooSilent.
                    If mstrParameter.Substring(0, 2).ToUpper.Equals("/M") Then
                        mbooVisible = True
                        mbooInteractive = True
                        Exit For
                    End If
                End If
            Next
            ' 一括設定(2017.08.17)

            ' ===== 中断許可
            For mintIdx = 0 To mcolArgument.Count - 1
                mstrParameter = mcolArgument.Item(mintIdx)
                If 2 <= mstrParameter.Length Then
                    ' Allowing abort also forces the window to be visible.
                    If mstrParameter.Substring(0, 2).ToUpper.Equals("/B") Then
                        mbooVisible = True
                        mbooAbortable = True
                        Exit For
                    End If
                End If
            Next

            ' ===== 上書き
            For mintIdx = 0 To mcolArgument.Count - 1
                mstrParameter = mcolArgument.Item(mintIdx)
                If 2 <= mstrParameter.Length Then
                    If mstrParameter.Substring(0, 2).ToUpper.Equals("/O") Then
                        mbooOverwrite = True
                        Exit For
                    End If
                End If
            Next

            ' ===== 処理実施
            Dim mfrmExecuteFunction As New frmExecuteFunction
            ' The product version is appended to the window caption before the form is started.
            mfrmExecuteFunction.Text = mfrmExecuteFunction.Text + " Ver" + Application.ProductVersion
            mfrmExecuteFunction.mdlstrMode = mstrMode
            mfrmExecuteFunction.mdlstrDevicePath = mstrDevicePath
            mfrmExecuteFunction.mdlstrAdditional = mstrAdditional
            mfrmExecuteFunction.mdlbooVisible = mbooVisible
            mfrmExecuteFunction.mdlbooAbortable = mbooAbortable
            mfrmExecuteFunction.mdlbooSilent = Not mbooInteractive
            mfrmExecuteFunction.mdlbooOverwrite = mbooOverwrite
            mfrmExecuteFunction.mdlStart()

            ' Main stays until the form is disposed, sleeping 100 ms and pumping messages between
            ' checks so the form can still respond; returning sooner would end Main while the work
            ' is still running.
            Do Until mfrmExecuteFunction.IsDisposed
                System.Threading.Thread.Sleep(100)
                Application.DoEvents()
            Loop
            mfrmExecuteFunction = Nothing

        Catch ex As Exception
            ' Any exception, including the parameter errors above, is shown as a critical message
            ' with no owner window; the exit code is whatever was last set.
            pubMessageBox(Nothing, ex.Message, False, MsgBoxStyle.Critical)
        Finally
            mcolArgument = Nothing
        End Try
    End Sub

    ' パラメーター ==============================================================================================================================================
    Public Function pubMessageBox(ByVal pfrmParent As Form, ByVal pstrMessage As String, ByVal pbooYesNo As Boolean, ByVal pStyle As MsgBoxStyle) As MsgBoxResult
        Dim mfrmMessageBox As New frmMessageBox

        Try
            With mfrmMessageBox
                ' All icons are moved onto PictureBox1's position so that the single icon made
                ' visible below always appears in the same spot.
                .PictureBox2.Left = .PictureBox1.Left
                .PictureBox2.Top = .PictureBox1.Top
                .PictureBox3.Left = .PictureBox1.Left
                .PictureBox3.Top = .PictureBox1.Top
                .PictureBox4.Left = .PictureBox1.Left
                .PictureBox4.Top = .PictureBox1.Top
                .PictureBox5.Left = .PictureBox1.Left
                .PictureBox5.Top = .PictureBox1.Top

                .PictureBox1.Visible = False
                .PictureBox2.Visible = False
                .PictureBox3.Visible = False
                .PictureBox4.Visible = False
                .PictureBox5.Visible = False
                .Button1.Visible = False
                .Button2.Visible = False
                .Button3.Visible = False

                .TextBox1.Text = pstrMessage

                ' A Yes/No dialog uses Button2 and Button3 and gives No the first tab stop;
                ' otherwise only Button1 shows, labelled OK.
                If pbooYesNo Then
                    .Button2.Text = My.Resources.R001_Yes
                    .Button2.Visible = True
                    .Button3.Text = My.Resources.R002_No
                    .Button3.Visible = True
                    .Button3.TabIndex = 0
                Else
                    .Button1.Text = My.Resources.R003_OK
                    .Button1.Visible = True
                    .Button1.TabIndex = 0
                End If

                ' Critical, Question, Information and Exclamation each have their own picture box;
                ' every other style falls back to PictureBox5.
                If pStyle = MsgBoxStyle.Critical Then
                    .PictureBox1.Visible = True
                ElseIf pStyle = MsgBoxStyle.Question Then
                    .PictureBox2.Visible = True
                ElseIf pStyle = MsgBoxStyle.Information Then
                    .PictureBox3.Visible = True
                ElseIf pStyle = MsgBoxStyle.Exclamation Then
                    .PictureBox4.Visible = True
                Else
                    .PictureBox5.Visible = True
                End If
                ' Blocks until the dialog closes, with pfrmParent as owner when one is given, and
                ' returns the result of the button pressed.
                pubMessageBox = .ShowDialog(pfrmParent)
            End With

        Catch ex As Exception
            Throw ex
        Finally
            ' The dialog is disposed here whether ShowDialog returned or threw, so each call makes
            ' and releases its own form.
            If mfrmMessageBox IsNot Nothing Then
                If Not mfrmMessageBox.IsDisposed Then
                    mfrmMessageBox.Dispose()
                End If
                mfrmMessageBox = Nothing
            End If
        End Try
    End Function

    ' パラメーター ==============================================================================================================================================
    Public Sub pubDivFolderAndFile(ByVal pstrPath As String, ByRef pstrFolder As String, ByRef pstrFile As String)
        ' Everything before the last backslash becomes the folder and the last piece becomes the
        ' file. "C:\a\b.txt" gives "C:\a" and "b.txt"; a path with no backslash gives an empty
        ' folder; a trailing backslash gives an empty file.
        Dim mvntValue() As String = Split(pstrPath, "\")
        Dim mstrFolder As String = ""
        Dim mstrFile As String = ""

        For mi As Integer = 0 To mvntValue.Count - 2
            ' A separator is added only once the folder is non-empty, so leading empty pieces are
            ' dropped: "\\srv\x\f" gives folder "srv\x".
            If Not mstrFolder.Equals("") Then
                mstrFolder += "\"
            End If
            mstrFolder += mvntValue(mi)
        Next
        If 1 <= mvntValue.Count Then
            mstrFile = mvntValue(mvntValue.Count - 1)
        End If

        pstrFolder = mstrFolder
        pstrFile = mstrFile
    End Sub

    ' パラメーター ==============================================================================================================================================
    Public Function pubTrimYen(
        ByVal pstrValue As String
    ) As String

        ' Removes at most one trailing backslash: "C:\work\" becomes "C:\work". The value must not
        ' be empty, because Substring is called at Length - 1.
        If pstrValue.Substring(pstrValue.Length - 1, 1).Equals("\") = True Then
            pubTrimYen = pstrValue.Substring(0, pstrValue.Length - 1)
        Else
            pubTrimYen = pstrValue
        End If
    End Function

    ' パラメーター ==============================================================================================================================================
    Public Function pubGetDestName(ByVal pstrDestName As String, ByVal pstrBase As String) As String
        ' For a base of "report.csv" this gives "report" and ".csv"; the leading dot is then
        ' removed so that <BASE_EXT> becomes "csv".
        Dim mstrName As String = IO.Path.GetFileNameWithoutExtension(pstrBase)
        Dim mstrExt As String = IO.Path.GetExtension(pstrBase)
        If Not mstrExt.Equals("") Then
            If mstrExt.First = "." Then
                mstrExt = mstrExt.Substring(1)
            End If
        End If

        ' Placeholders are replaced literally and case-sensitively: "<BASE_NAME>_bak.<BASE_EXT>"
        ' with base "report.csv" gives "report_bak.csv". Each date or time token reads the clock
        ' separately with its own Format call.
        Return pstrDestName.Replace("<BASE_NAME>", mstrName) _
                           .Replace("<BASE_EXT>", mstrExt) _
                           .Replace("<YEAR>", Format(Now(), "yyyy")) _
                           .Replace("<MONTH>", Format(Now(), "MM")) _
                           .Replace("<DAY>", Format(Now(), "dd")) _
                           .Replace("<HOUR>", Format(Now(), "HH")) _
                           .Replace("<MINUTE>", Format(Now(), "mm")) _
                           .Replace("<SECOND>", Format(Now(), "ss")) _
                           .Replace("<DATE>", Format(Now(), "yyyyMMdd")) _
                           .Replace("<TIME>", Format(Now(), "HHmmss")) _
                           .Replace("<DATETIME>", Format(Now(), "yyyyMMddHHmmss"))

    End Function

End Module
