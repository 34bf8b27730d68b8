''' <summary>
''' Runs one device operation chosen by mdlstrMode (list, download, upload, rename, remove or create
''' folder) on a background worker while a progress window shows how far it has got. The caller sets
''' the public fields and then calls mdlStart. mdlStart either shows a confirm panel, which cmdStart
''' answers by enabling Timer1, or in silent mode enables Timer1 at once. Timer1's one tick launches
''' bgWorker. DoWork runs off the UI thread and makes every form change through Me.Invoke with the
''' delegates declared at the end. It sets Environment.ExitCode for each outcome and, except after
''' an interactive success, ends by disposing the form. Cancel sets an abort flag under a lock, and
''' the worker checks that flag between items and asks the user to confirm.
''' </summary>
Public Class frmExecuteFunction
    ''' <summary>
    ''' Path of the work file that is handed to every device library call. It is filled in by
    ''' mdlStart, so mdlStart must run before the worker starts.
    ''' </summary>
    Public pubstrWorkFile As String = ""
    ''' <summary>
    ''' Set to true by cmdCancel while a run is in progress. The worker checks it before each item
    ''' and clears it again if the user declines the abort prompt.
    ''' </summary>
    Public mdlbooAbort As Boolean = False
    ''' <summary>
    ''' Set to true once the user confirms an abort, and reset at the start of DoWork. When this
    ''' flag and mdlbooAbort are both true after a download or upload call returns, the run stops.
    ''' </summary>
    Public mdlbooAbortCommit As Boolean = False
    ''' <summary>
    ''' Decides whether the cancel button shows while running and whether the close box presses that
    ''' button. mdlCompleted sets it to true so that the close box works as OK at the end.
    ''' </summary>
    Public mdlbooAbortable As Boolean = False
    ''' <summary>
    ''' Read only in silent mode. True shows the window normally and in the taskbar; false keeps it
    ''' minimized and out of the taskbar.
    ''' </summary>
    Public mdlbooVisible As Boolean = False
    ''' <summary>
    ''' In silent mode there is no confirm panel and no error box, and the form closes itself after
    ''' success instead of waiting for OK.
    ''' </summary>
    Public mdlbooSilent As Boolean = False
    ''' <summary>
    ''' Two-letter operation code (GL, DL, UL, RN, RM or CF). Any other value leaves the start label
    ''' unset and makes the worker only close the device and the form.
    ''' </summary>
    Public mdlstrMode As String
    ''' <summary>
    ''' Path on the device side. Most modes split it into a folder and a name pattern; CF uses it
    ''' whole as the parent folder.
    ''' </summary>
    Public mdlstrDevicePath As String
    ''' <summary>
    ''' Its meaning depends on the mode. In GL it is the local list file; in DL the local folder and
    ''' name template; in UL the local source folder and pattern; in RN the new-name template; in CF
    ''' the new folder name. RM does not read it.
    ''' </summary>
    Public mdlstrAdditional As String
    ''' <summary>
    ''' Decides what happens when the destination name already exists: true removes the existing
    ''' item first, false stops with the same-file-exists exit code. CF does not consult it.
    ''' </summary>
    Public mdlbooOverwrite As Boolean
    ''' <summary>
    ''' Lock taken when cmdCancel sets the abort flag. It is set to Nothing when the form is
    ''' disposed.
    ''' </summary>
    Private mdlobjForLock As New Object

    ''' <summary>
    ''' Prepares the form for a single run, so mode, paths and flags must already be set. It places
    ''' the window, creates the work folder, resets the progress display, and chooses between the
    ''' confirm view and an immediate start.
    ''' </summary>
    Public Sub mdlStart()
        ' A negative coordinate in the saved location, for example (-1, 100), is treated as no
        ' usable position, so the form is centered instead.
        If My.Settings.WindowLocation.X < 0 Or My.Settings.WindowLocation.Y < 0 Then
            Me.StartPosition = FormStartPosition.CenterScreen
        Else
            Me.StartPosition = FormStartPosition.Manual
            Me.Location = My.Settings.WindowLocation
        End If

        ' The work file path is Documents\SelvoNor\SelvoNor.tmp. Its folder is created here so that
        ' every library call gets a path whose parent exists.
        pubstrWorkFile = Environment.GetFolderPath(
            folder:=Environment.SpecialFolder.MyDocuments) & "\SelvoNor"
        If Not IO.Directory.Exists(path:=pubstrWorkFile) Then
            IO.Directory.CreateDirectory(path:=pubstrWorkFile)
        End If
        pubstrWorkFile &= "\SelvoNor.tmp"

        ' Both bars start at 0 of 1 so that they show as empty until the worker's first report
        ' sets the real range.
        lblMessage.Text = "-----"
        pgbFiles.Value = 0
        pgbFiles.Minimum = 0
        pgbFiles.Maximum = 1
        lblFiles.Text = "-----"
        pgbBytes.Value = 0
        pgbBytes.Minimum = 0
        pgbBytes.Maximum = 1
        lblBytes.Text = "-----"

        ' The start label shows the mode's own message in angle brackets, followed by the shared
        ' text R1003, on the confirm panel.
        Select Case mdlstrMode
            Case "GL"
                lblStartMessage.Text = "< " & My.Resources.R202_GetListMessage & " >" & vbCrLf & vbCrLf & My.Resources.R1003
            Case "DL"
                lblStartMessage.Text = "< " & My.Resources.R201_DownloadMessage & " >" & vbCrLf & vbCrLf & My.Resources.R1003
            Case "UL"
                lblStartMessage.Text = "< " & My.Resources.R203_UploadMessage & " >" & vbCrLf & vbCrLf & My.Resources.R1003
            Case "RN"
                lblStartMessage.Text = "< " & My.Resources.R204_RenameMessage & " >" & vbCrLf & vbCrLf & My.Resources.R1003
            Case "RM"
                lblStartMessage.Text = "< " & My.Resources.R205_RemoveMessage & " >" & vbCrLf & vbCrLf & My.Resources.R1003
            Case "CF"
                lblStartMessage.Text = "< " & My.Resources.R206_CreateFolderMessage & " >" & vbCrLf & vbCrLf & My.Resources.R1003
        End Select
        ' cmdCancel_Click tells running from finished by comparing this button's text with
        ' R004_Abort. Because of that, R004_Abort and R003_OK must be different texts.
        cmdCancel.Text = My.Resources.R004_Abort
        cmdStart.Text = My.Resources.R001_Yes
        cmdStop.Text = My.Resources.R002_No

        ' The button shows while running only when abortable. mdlCompleted shows it as OK.
        cmdCancel.Visible = mdlbooAbortable

        ' Panel2 is the progress view and Panel3 is the confirm view. Both fill the form, and only
        ' one of them is visible at a time.
        Panel2.Dock = DockStyle.Fill
        Panel3.Dock = DockStyle.Fill
        ' An interactive run shows the confirm view and waits for cmdStart or cmdStop; a silent
        ' run shows the progress view and starts straight away.
        If mdlbooSilent = False Then
            Panel2.Visible = False
            Panel3.Visible = True

            Me.WindowState = FormWindowState.Normal
            Me.ShowInTaskbar = True
            Me.Visible = True
        Else
            Panel2.Visible = True
            Panel3.Visible = False

            If mdlbooVisible Then
                Me.WindowState = FormWindowState.Normal
                Me.ShowInTaskbar = True
            Else
                Me.WindowState = FormWindowState.Minimized
                Me.ShowInTaskbar = False
            End If
            Me.Visible = True
            ' The worker is started from the timer's tick rather than here, so mdlStart returns
            ' and the form appears before any work begins.
            Timer1.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Declining at the confirm panel sets the cancel exit code and disposes the form without
    ''' running anything.
    ''' </summary>
    Private Sub cmdStop_Click(sender As Object, e As EventArgs) Handles cmdStop.Click
        Environment.ExitCode = PUB_EXIT_CODE.mCancel
        Call mdlCloseAction()
    End Sub

    ''' <summary>
    ''' Takes the same path a silent run takes: switch to the progress view and let the timer start
    ''' the worker.
    ''' </summary>
    Private Sub cmdStart_Click(sender As Object, e As EventArgs) Handles cmdStart.Click
        Panel2.Visible = True
        Panel3.Visible = False
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' Saves the window location for the next mdlStart. Every close path in this class ends in
    ''' Dispose through mdlCloseAction, so this handler runs for each of them.
    ''' </summary>
    Private Sub frmExecuteFunction_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        My.Settings.WindowLocation = Me.Location
        My.Settings.Save()

        mdlobjForLock = Nothing
    End Sub

    ''' <summary>
    ''' The timer is used once. It disables itself first so that a second tick cannot call
    ''' RunWorkerAsync while the worker is busy, which would throw.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Me.Timer1.Enabled = False
        Me.bgWorker.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' The close box never closes the form directly. While abortable it presses cmdCancel instead:
    ''' during a run that requests an abort, and after mdlCompleted it closes the form. When not
    ''' abortable the click is ignored. Closes for any other reason go ahead.
    ''' </summary>
    Private Sub frmExecuteFunction_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True

            If mdlbooAbortable = True Then
                cmdCancel.PerformClick()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The button's text decides its role. With the abort text it only raises the flag, and the
    ''' worker sees it before the next item. With the OK text set by mdlCompleted it closes the
    ''' form.
    ''' </summary>
    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        If cmdCancel.Text.Equals(My.Resources.R004_Abort) = True Then
            SyncLock mdlobjForLock
                mdlbooAbort = True
            End SyncLock

        Else
            mdlCloseAction()
        End If
    End Sub

    Public Sub mdlCloseAction()
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Invoked from the worker on the UI thread. Yes confirms the abort; any other answer lets the
    ''' run continue.
    ''' </summary>
    Public Function mdlAbortAction() As Boolean

        If mdlMain.pubMessageBox(Me, My.Resources.R111_AbortFunction,
                                 True, MsgBoxStyle.Question) = MsgBoxResult.Yes Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Sets the status line; the worker calls it through Invoke at the start of each mode.
    ''' </summary>
    Private Sub mdlSetMessage(ByVal pstrMessage As String)
        lblMessage.Text = pstrMessage
    End Sub
    ''' <summary>
    ''' A value of 0 starts a new range. Value is zeroed before Maximum is set, so the bar never
    ''' holds a value above a smaller new Maximum. Any other value only moves the bar, so it must
    ''' stay within the Maximum from the last zero call. For 3 items the loop shows 0/3, 1/3 and
    ''' 2/3, and the final call after the loop shows 3/3.
    ''' </summary>
    Public Sub mdlSetProgressFiles(ByVal pstrMessage As String,
                                   ByVal pintMax As Integer, ByVal pintValue As Integer)
        With pgbFiles
            .SuspendLayout()
            If pintValue = 0 Then
                .Minimum = 0
                .Value = 0
                .Maximum = pintMax
            Else
                .Value = pintValue
            End If
            lblFiles.Text = pstrMessage & " (" & .Value & " / " & .Maximum & " )"
            .ResumeLayout()
        End With
    End Sub
    ''' <summary>
    ''' ProgressBar takes Integer values, so ULong byte counts are divided by a power of ten until
    ''' the maximum fits. CInt throws on overflow, and each catch multiplies the divisor by 10. For
    ''' example, a max of 5,000,000,000 fails once, so the divisor becomes 10 and the max
    ''' 500,000,000. A value of 1,234,567,890 then shows as 123,456,789.
    ''' </summary>
    Public Sub mdlSetProgressBytes(ByVal plngMax As ULong, ByVal plngValue As ULong)
        Dim intMagnification As Integer = 1
        Dim lngDenominator As ULong = 0
        With pgbBytes
            .SuspendLayout()
            lngDenominator = plngMax
            Do
                Try
                    Dim intDenominator As Integer
                    intDenominator = CInt(lngDenominator)
                    Exit Do
                Catch ex As Exception
                    intMagnification = intMagnification * 10
                    lngDenominator = CULng(plngMax \ intMagnification)
                End Try
            Loop
            plngMax = CULng(plngMax \ intMagnification)
            lngDenominator = CULng(plngValue \ intMagnification)
            ' A value of 0 starts a new range, as on the files bar. Otherwise the scaled value is
            ' clamped to the bar's current Maximum, which is the one set by the last zero-value
            ' call, so a value past it cannot throw.
            If plngValue = 0 Then
                .Minimum = 0
                .Value = 0
                .Maximum = CInt(plngMax)
            ElseIf lngDenominator > .Maximum Then
                .Value = .Maximum
            Else
                .Value = CInt(lngDenominator)
            End If

            ' The label shows the scaled numbers, not raw byte counts (for example 123456789 /
            ' 500000000).
            lblBytes.Text = .Value & " / " & .Maximum
            .ResumeLayout()
        End With
    End Sub

    ''' <summary>
    ''' Shows a message box owned by this form, so the worker can raise errors through Invoke.
    ''' </summary>
    Public Function mdlMessageBoxEx(ByVal pstrMessage As String,
                                  pbooYesNo As Boolean,
                                  ByVal pStyle As MsgBoxStyle) As MsgBoxResult
        Return mdlMain.pubMessageBox(Me, pstrMessage, pbooYesNo, pStyle)
    End Function

    ''' <summary>
    ''' Used only in interactive runs. It turns the cancel button into a visible OK and colors the
    ''' bars. It also sets mdlbooAbortable so that the close box acts as OK. The worker returns
    ''' right after this call, so the form stays open until the user closes it.
    ''' </summary>
    Public Sub mdlCompleted()
        cmdCancel.Text = My.Resources.R003_OK
        cmdCancel.Visible = True
        pgbBytes.ForeColor = Color.Lime
        pgbFiles.ForeColor = Color.Lime
        mdlbooAbortable = True
    End Sub

    ''' <summary>
    ''' Runs on the worker thread. Each mode announces itself, opens the device, gathers its items,
    ''' and loops with an abort check and a progress report per item. It stops with the not-exist
    ''' code when there are no items, then reports completion and sets the success exit code. Any
    ''' failure throws to the Catch. The Finally always closes the device.
    ''' </summary>
    Private Sub bgWorker_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bgWorker.DoWork
        ' Cleared at the start so that only an abort confirmed during this run counts.
        mdlbooAbortCommit = False

        Dim strTargetFolder As String = ""
        Dim strTargetObj As String = ""

        Dim strSrcFile As String = ""
        Dim strAddPath As String = ""
        Dim strAddFile As String = ""

        Dim strFields() As String
        Dim strRecords() As String
        Dim i As Integer
        Dim strTargetFile As String = ""

        Dim strDeviceId As String = ""
        Dim strErrMsg As String = ""
        Dim strObjId As String = ""
        Dim booFolder As Boolean = False
        Try
            Select Case mdlstrMode
                Case "GL" 'GetList
                    Me.Invoke(New mdlSetMessageDelegate(AddressOf mdlSetMessage), My.Resources.R202_GetListMessage)

                    ' The device path is split into a folder and a last name. An empty name means
                    ' the whole folder, so "*" is used.
                    mdlMain.pubDivFolderAndFile(Me.mdlstrDevicePath, strTargetFolder, strTargetObj)
                    If strTargetObj.Equals("") = True Then strTargetObj = "*"

                    ' The device must open before any record query. On failure the code sets the
                    ' open-error exit code and throws with the call's name as a prefix.
                    If mdlSelvoNorLib.MtpEx_OpenDevice(Me.pubstrWorkFile,
                                                     strTargetFolder, strDeviceId, strErrMsg) = False Then
                        Environment.ExitCode = PUB_EXIT_CODE.mOpenError
                        Throw New Exception("MtpEx_OpenDevice:" & strErrMsg)
                    End If

                    ' Returns tab-separated records. Field 0 is passed as the object id to
                    ' download, rename and remove, field 2 is the shown name, and GL writes fields
                    ' 1 and 2. GL passes True as the first flag where the other modes pass False.
                    strRecords = mdlSelvoNorLib.MtpEx_GetObjectRecords(Me.pubstrWorkFile,
                                                                     strTargetFolder, strTargetObj, True, True, strErrMsg)

                    ' The list file is overwritten, not appended, and written as UTF-8 with one
                    ' line per record: field 1, a tab, then field 2. It is opened before the empty
                    ' check, so zero records still leave an empty file.
                    Using sw As New IO.StreamWriter(Me.mdlstrAdditional, False, System.Text.Encoding.GetEncoding("UTF-8"))
                        For i = 0 To strRecords.Count - 1
                            ' Abort is only checked between items. If the user declines, the flag
                            ' is cleared and the loop goes on. GL throws without setting
                            ' mdlbooAbortCommit.
                            If mdlbooAbort = True Then
                                If Invoke(New mdlAbortActionDelegate(AddressOf mdlAbortAction)) = True Then
                                    Throw New System.Exception(My.Resources.R116_Aborted)
                                Else
                                    mdlbooAbort = False
                                End If
                            End If
                            strFields = Split(strRecords(i), vbTab)

                            Me.Invoke(New mdlSetProgressFilesDelegate(AddressOf mdlSetProgressFiles), strFields(2), strRecords.Count, i)

                            sw.WriteLine(strFields(1) & vbTab & strFields(2))
                        Next
                    End Using

                    ' The check comes after the loop. With zero records the loop does not run, and
                    ' the error is raised here.
                    If strRecords.Count = 0 Then
                        Environment.ExitCode = PUB_EXIT_CODE.mNotExistError
                        Throw New System.Exception(My.Resources.R107_TargetNotExist)
                    End If

                    ' After the loop, i equals Count, so this last report fills the bar and shows
                    ' the completed text.
                    Me.Invoke(New mdlSetProgressFilesDelegate(AddressOf mdlSetProgressFiles), My.Resources.R115_Completed, strRecords.Count, i)
                    Environment.ExitCode = PUB_EXIT_CODE.mSuccess
                    ' An interactive success invokes mdlCompleted and returns early; the Finally
                    ' still closes the device, but the final close is skipped. A silent success
                    ' falls through to the final close.
                    If mdlbooSilent = False Then
                        Me.Invoke(New mdlCompletedDelegate(AddressOf mdlCompleted))
                        Exit Sub
                    Else
                        '処理完了する。
                    End If

                Case "DL" 'DownLoad
                    Me.Invoke(New mdlSetMessageDelegate(AddressOf mdlSetMessage), My.Resources.R201_DownloadMessage)

                    mdlMain.pubDivFolderAndFile(Me.mdlstrDevicePath, strTargetFolder, strTargetObj)
                    If strTargetObj.Equals("") = True Then strTargetObj = "*"
                    ' mdlstrAdditional is split into the local folder and a name template.
                    ' pubGetDestName combines that template with each device name to build the
                    ' local file name.
                    mdlMain.pubDivFolderAndFile(Me.mdlstrAdditional, strAddPath, strAddFile)

                    If mdlSelvoNorLib.MtpEx_OpenDevice(Me.pubstrWorkFile,
                                                     strTargetFolder, strDeviceId, strErrMsg) = False Then
                        Environment.ExitCode = PUB_EXIT_CODE.mOpenError
                        Throw New Exception("MtpEx_OpenDevice:" & strErrMsg)
                    End If

                    strRecords = mdlSelvoNorLib.MtpEx_GetObjectRecords(Me.pubstrWorkFile,
                                                                     strTargetFolder, strTargetObj, False, True, strErrMsg)

                    ' For each record the loop builds the local path, reports progress, checks the
                    ' folder and any existing file, then downloads by object id.
                    For i = 0 To strRecords.Count - 1
                        If mdlbooAbort = True Then
                            If Invoke(New mdlAbortActionDelegate(AddressOf mdlAbortAction)) = True Then
                                ' Marks the abort as confirmed before throwing, so the Catch sees
                                ' mdlbooAbort still set and records the cancel exit code.
                                mdlbooAbortCommit = True
                                Throw New System.Exception(My.Resources.R116_Aborted)
                            Else
                                mdlbooAbort = False
                            End If
                        End If
                        strFields = Split(strRecords(i), vbTab)
                        strTargetFile = strAddPath & "\" & mdlMain.pubGetDestName(strAddFile, strFields(2))
                        Me.Invoke(New mdlSetProgressFilesDelegate(AddressOf mdlSetProgressFiles), strFields(2), strRecords.Count, i)

                        ' The local folder is checked before each file. If it disappears mid-run,
                        ' the next file stops the run with the not-exist code, and files already
                        ' downloaded remain.
                        If IO.Directory.Exists(strAddPath) = False Then
                            Environment.ExitCode = PUB_EXIT_CODE.mNotExistError
                            Throw New Exception(My.Resources.R022_FolderNotFound)
                        End If

                        ' An existing local file is deleted when overwrite is on. Otherwise the
                        ' run stops with the same-file exit code.
                        If IO.File.Exists(strTargetFile) = True Then
                            If mdlbooOverwrite = True Then
                                IO.File.Delete(strTargetFile)
                            Else
                                Environment.ExitCode = PUB_EXIT_CODE.mSameFileExistError
                                Throw New Exception(My.Resources.R079_ExistSameFileName)
                            End If
                        End If

                        ' The form itself is handed to the download call. After a successful call
                        ' the loop continues unless both abort flags are set.
                        If mdlSelvoNorLib.MtpEx_DownloadFile(Me, strFields(0), strTargetFile, strErrMsg) = True Then
                            If mdlbooAbort = True And mdlbooAbortCommit = True Then
                                Throw New Exception(My.Resources.R116_Aborted)
                            End If
                        Else
                            Throw New Exception("MtpEx_DownloadFile:" & strErrMsg)
                        End If
                    Next

                    If strRecords.Count = 0 Then
                        Environment.ExitCode = PUB_EXIT_CODE.mNotExistError
                        Throw New System.Exception(My.Resources.R107_TargetNotExist)
                    End If

                    Me.Invoke(New mdlSetProgressFilesDelegate(AddressOf mdlSetProgressFiles), My.Resources.R115_Completed, strRecords.Count, i)
                    Environment.ExitCode = PUB_EXIT_CODE.mSuccess
                    If mdlbooSilent = False Then
                        Me.Invoke(New mdlCompletedDelegate(AddressOf mdlCompleted))
                        Exit Sub
                    Else
                        '処理完了する。
                    End If

                Case "UL" 'UpLoad
                    Me.Invoke(New mdlSetMessageDelegate(AddressOf mdlSetMessage), My.Resources.R203_UploadMessage)

                    mdlMain.pubDivFolderAndFile(Me.mdlstrDevicePath, strTargetFolder, strTargetObj)
                    ' When the device path ends in no name template, this one is passed to
                    ' pubGetDestName for each source file.
                    If strTargetObj.Equals("") = True Then strTargetObj = "<BASE_NAME>.<BASE_EXT>"
                    ' The local side is a source folder plus a file pattern, and an empty pattern
                    ' uploads every file.
                    mdlMain.pubDivFolderAndFile(Me.mdlstrAdditional, strAddPath, strAddFile)
                    If strAddFile.Equals("") = True Then strAddFile = "*"

                    If mdlSelvoNorLib.MtpEx_OpenDevice(Me.pubstrWorkFile,
                                                     strTargetFolder, strDeviceId, strErrMsg) = False Then
                        Environment.ExitCode = PUB_EXIT_CODE.mOpenError
                        Throw New Exception("MtpEx_OpenDevice:" & strErrMsg)
                    End If
                    ' Unlike DL, the folder is checked only once, before listing, and only after
                    ' the device has opened.
                    If IO.Directory.Exists(strAddPath) = False Then
                        Environment.ExitCode = PUB_EXIT_CODE.mNotExistError
                        Throw New Exception(My.Resources.R022_FolderNotFound)
                    End If
                    ' The records here are full local paths from a non-recursive listing, not
                    ' tab-separated device records.
                    strRecords = IO.Directory.GetFiles(strAddPath, strAddFile)

                    For i = 0 To strRecords.Count - 1
                        If mdlbooAbort = True Then
                            If Invoke(New mdlAbortActionDelegate(AddressOf mdlAbortAction)) = True Then
                                mdlbooAbortCommit = True
                                Throw New System.Exception(My.Resources.R116_Aborted)
                            Else
                                mdlbooAbort = False
                            End If
                        End If

                        strSrcFile = strRecords(i)
                        ' The destination name comes from the template and the full source path.
                        ' Progress shows that destination name rather than the source.
                        strTargetFile = mdlMain.pubGetDestName(strTargetObj, strRecords(i))
                        Me.Invoke(New mdlSetProgressFilesDelegate(AddressOf mdlSetProgressFiles), strTargetFile, strRecords.Count, i)

                        ' A successful lookup of the destination path with True as the fourth
                        ' argument means an object with that name exists. Overwrite removes it
                        ' first; otherwise the run stops with the same-file code.
                        If mdlSelvoNorLib.MtpEx_GetObjectId(Me.pubstrWorkFile,
                                                          strTargetFolder & "\" & strTargetFile,
                                                          strObjId,
                                                          True,
                                                          strErrMsg) = True Then
                            If mdlbooOverwrite = True Then
                                If mdlSelvoNorLib.MtpEx_RemoveObject(strObjId, strErrMsg) = False Then
                                    Throw New System.Exception("MtpEx_RemoveObject:" & strErrMsg)
                                End If
                            Else
                                Environment.ExitCode = PUB_EXIT_CODE.mSameFileExistError
                                Throw New Exception(My.Resources.R079_ExistSameFileName)
                            End If
                        End If

                        ' Looks up the target folder's id again for each file, with booFolder
                        ' (which stays False), to use as the upload parent. A failed lookup sets
                        ' the not-exist code.
                        If mdlSelvoNorLib.MtpEx_GetObjectId(Me.pubstrWorkFile, strTargetFolder, strObjId, booFolder, strErrMsg) Then
                            If mdlSelvoNorLib.MtpEx_UploadFile(Me, strObjId, strTargetFile, strSrcFile, strErrMsg) = True Then
                                ' As in download, a confirmed abort during the transfer is acted
                                ' on after the call returns; one not yet confirmed is asked before
                                ' the next file.
                                If mdlbooAbort = True And mdlbooAbortCommit = True Then
                                    Throw New Exception(My.Resources.R116_Aborted)
                                End If
                            Else
                                Throw New Exception("MtpEx_UploadFile:" & strErrMsg)
                            End If
                        Else
                            Environment.ExitCode = PUB_EXIT_CODE.mNotExistError
                            Throw New Exception("MtpEx_GetObjectId:" & strErrMsg)
                        End If
                    Next

                    If strRecords.Count = 0 Then
                        Environment.ExitCode = PUB_EXIT_CODE.mNotExistError
                        Throw New System.Exception(My.Resources.R107_TargetNotExist)
                    End If
                    Me.Invoke(New mdlSetProgressFilesDelegate(AddressOf mdlSetProgressFiles), My.Resources.R115_Completed, strRecords.Count, i)
                    Environment.ExitCode = PUB_EXIT_CODE.mSuccess
                    If mdlbooSilent = False Then
                        Me.Invoke(New mdlCompletedDelegate(AddressOf mdlCompleted))
                        Exit Sub
                    Else
                        '処理完了する。
                    End If

                Case "RN" 'ReName
                    Me.Invoke(New mdlSetMessageDelegate(AddressOf mdlSetMessage), My.Resources.R204_RenameMessage)

                    mdlMain.pubDivFolderAndFile(Me.mdlstrDevicePath, strTargetFolder, strTargetObj)
                    ' Each object's new name is built from mdlstrAdditional as a template and its
                    ' current name. If two objects map to the same name, the second one hits the
                    ' existing-name check below.
                    If strTargetObj.Equals("") = True Then strTargetObj = "*"

                    If mdlSelvoNorLib.MtpEx_OpenDevice(Me.pubstrWorkFile,
                                                     strTargetFolder, strDeviceId, strErrMsg) = False Then
                        Environment.ExitCode = PUB_EXIT_CODE.mOpenError
                        Throw New Exception("MtpEx_OpenDevice:" & strErrMsg)
                    End If

                    strRecords = mdlSelvoNorLib.MtpEx_GetObjectRecords(Me.pubstrWorkFile,
                                                                     strTargetFolder, strTargetObj, False, True, strErrMsg)

                    For i = 0 To strRecords.Count - 1
                        If mdlbooAbort = True Then
                            If Invoke(New mdlAbortActionDelegate(AddressOf mdlAbortAction)) = True Then
                                mdlbooAbortCommit = True
                                Throw New System.Exception(My.Resources.R116_Aborted)
                            Else
                                mdlbooAbort = False
                            End If
                        End If
                        strFields = Split(strRecords(i), vbTab)

                        strTargetFile = mdlMain.pubGetDestName(Me.mdlstrAdditional, strFields(2))
                        Me.Invoke(New mdlSetProgressFilesDelegate(AddressOf mdlSetProgressFiles), strTargetFile, strRecords.Count, i)

                        If mdlSelvoNorLib.MtpEx_GetObjectId(Me.pubstrWorkFile,
                                                          strTargetFolder & "\" & strTargetFile,
                                                          strObjId,
                                                          True,
                                                          strErrMsg) = True Then
                            If mdlbooOverwrite = True Then
                                If mdlSelvoNorLib.MtpEx_RemoveObject(strObjId, strErrMsg) = False Then
                                    Throw New System.Exception("MtpEx_RemoveObject:" & strErrMsg)
                                End If
                            Else
                                Environment.ExitCode = PUB_EXIT_CODE.mSameFileExistError
                                Throw New Exception(My.Resources.R079_ExistSameFileName)
                            End If
                        End If

                        ' The object that gets renamed is the record's field 0, not the id
                        ' returned by the existence lookup just above.
                        strObjId = strFields(0)
                        If mdlSelvoNorLib.MtpEx_RenameObject(strObjId, strTargetFile, strErrMsg) = False Then
                            Throw New System.Exception("MtpEx_RenameObject:" & strErrMsg)
                        End If
                    Next

                    If strRecords.Count = 0 Then
                        Environment.ExitCode = PUB_EXIT_CODE.mNotExistError
                        Throw New System.Exception(My.Resources.R107_TargetNotExist)
                    End If
                    Me.Invoke(New mdlSetProgressFilesDelegate(AddressOf mdlSetProgressFiles),
                              My.Resources.R115_Completed,
                              strRecords.Count, i)
                    Environment.ExitCode = PUB_EXIT_CODE.mSuccess
                    If mdlbooSilent = False Then
                        Me.Invoke(New mdlCompletedDelegate(AddressOf mdlCompleted))
                        Exit Sub
                    Else
                        '処理完了する。
                    End If

                Case "RM" 'ReMove
                    Me.Invoke(New mdlSetMessageDelegate(AddressOf mdlSetMessage), My.Resources.R205_RemoveMessage)

                    mdlMain.pubDivFolderAndFile(Me.mdlstrDevicePath, strTargetFolder, strTargetObj)
                    If strTargetObj.Equals("") = True Then strTargetObj = "*"

                    If mdlSelvoNorLib.MtpEx_OpenDevice(Me.pubstrWorkFile,
                                                     strTargetFolder, strDeviceId, strErrMsg) = False Then
                        Environment.ExitCode = PUB_EXIT_CODE.mOpenError
                        Throw New Exception("MtpEx_OpenDevice:" & strErrMsg)
                    End If

                    strRecords = mdlSelvoNorLib.MtpEx_GetObjectRecords(Me.pubstrWorkFile,
                                                                     strTargetFolder, strTargetObj, False, True, strErrMsg)

                    ' Every matching object is removed, so the default "*" empties the folder.
                    ' Abort is checked only between removals, and objects removed before a failure
                    ' stay removed.
                    For i = 0 To strRecords.Count - 1
                        If mdlbooAbort = True Then
                            If Invoke(New mdlAbortActionDelegate(AddressOf mdlAbortAction)) = True Then
                                mdlbooAbortCommit = True
                                Throw New System.Exception(My.Resources.R116_Aborted)
                            Else
                                mdlbooAbort = False
                            End If
                        End If
                        strFields = Split(strRecords(i), vbTab)

                        strObjId = strFields(0)
                        strTargetFile = strFields(2)
                        Me.Invoke(New mdlSetProgressFilesDelegate(AddressOf mdlSetProgressFiles), strTargetFile, strRecords.Count, i)

                        If mdlSelvoNorLib.MtpEx_RemoveObject(strObjId, strErrMsg) = False Then
                            Throw New System.Exception("MtpEx_RemoveObject:" & strErrMsg)
                        End If
                    Next

                    If strRecords.Count = 0 Then
                        Environment.ExitCode = PUB_EXIT_CODE.mNotExistError
                        Throw New System.Exception(My.Resources.R107_TargetNotExist)
                    End If
                    Me.Invoke(New mdlSetProgressFilesDelegate(AddressOf mdlSetProgressFiles), My.Resources.R115_Completed, strRecords.Count, i)
                    Environment.ExitCode = PUB_EXIT_CODE.mSuccess
                    If mdlbooSilent = False Then
                        Me.Invoke(New mdlCompletedDelegate(AddressOf mdlCompleted))
                        Exit Sub
                    Else
                        '処理完了する。
                    End If

                Case "CF" 'CreateFolder
                    Me.Invoke(New mdlSetMessageDelegate(AddressOf mdlSetMessage), My.Resources.R206_CreateFolderMessage)

                    ' The device path, passed through pubTrimYen, is used whole as the parent
                    ' folder rather than split as in the other modes.
                    strTargetFolder = mdlMain.pubTrimYen(Me.mdlstrDevicePath)
                    If mdlSelvoNorLib.MtpEx_OpenDevice(Me.pubstrWorkFile,
                                                     strTargetFolder, strDeviceId, strErrMsg) = False Then
                        Environment.ExitCode = PUB_EXIT_CODE.mOpenError
                        Throw New Exception("MtpEx_OpenDevice:" & strErrMsg)
                    End If

                    ' Folder creation counts as a single step: it reports 0 of 1 here and 1 of 1
                    ' after it succeeds.
                    Me.Invoke(New mdlSetProgressFilesDelegate(AddressOf mdlSetProgressFiles), Me.mdlstrAdditional, 1, 0)

                    ' An existing object with the new name always stops the run; mdlbooOverwrite
                    ' is not consulted. CF has no abort check.
                    If mdlSelvoNorLib.MtpEx_GetObjectId(Me.pubstrWorkFile,
                                                      strTargetFolder & "\" & Me.mdlstrAdditional,
                                                      strObjId,
                                                      True,
                                                      strErrMsg) = True Then
                        Environment.ExitCode = PUB_EXIT_CODE.mSameFileExistError
                        Throw New Exception(My.Resources.R079_ExistSameFileName)
                    End If

                    If mdlSelvoNorLib.MtpEx_GetObjectId(Me.pubstrWorkFile, strTargetFolder, strObjId, booFolder, strErrMsg) Then
                        If mdlSelvoNorLib.MtpEx_CreateFolder(strObjId, Me.mdlstrAdditional, strErrMsg) = True Then
                            Me.Invoke(New mdlSetProgressFilesDelegate(AddressOf mdlSetProgressFiles), Me.mdlstrAdditional, 1, 1)
                        Else
                            Throw New Exception("MtpEx_CreateFolder:" & strErrMsg)
                        End If
                    Else
                        Environment.ExitCode = PUB_EXIT_CODE.mNotExistError
                        Throw New Exception("MtpEx_GetObjectId:" & strErrMsg)
                    End If

                    Environment.ExitCode = PUB_EXIT_CODE.mSuccess
                    If mdlbooSilent = False Then
                        Me.Invoke(New mdlCompletedDelegate(AddressOf mdlCompleted))
                        Exit Sub
                    Else
                        '処理完了する。
                    End If

            End Select

        Catch ex As Exception
            ' If the abort flag is still set when any exception arrives, the exit code becomes
            ' cancel, replacing any code set before the throw. Otherwise the code set before the
            ' throw stands. A silent run reports failure only through the exit code.
            If mdlbooAbort = True Then
                Environment.ExitCode = PUB_EXIT_CODE.mCancel
            End If
            If mdlbooSilent = False Then
                Me.Invoke(New mdlMessageBoxExDelegate(AddressOf mdlMessageBoxEx),
                          My.Resources.R117_Error & vbCrLf & ex.Message, False, MsgBoxStyle.Critical)
            End If

        Finally
            ' The device is closed on every path, including the early return after mdlCompleted.
            ' Errors from the close are swallowed so they cannot skip the final form close.
            Try
                mdlSelvoNorLib.MtpCloseDevice()
            Catch ex As Exception

            End Try
        End Try

        ' Disposes the form on the UI thread. This line is reached after any error and after a
        ' silent success.
        Me.Invoke(New mdlCloseActionDelegate(AddressOf mdlCloseAction))
    End Sub

    ''' <summary>
    ''' Opens the link label's own text through the shell, and any failure to start it is ignored.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Try
            Process.Start(LinkLabel1.Text)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Invoke needs a delegate whose signature matches each UI method the worker calls; these types
    ''' supply them.
    ''' </summary>
    Public Delegate Function mdlAbortActionDelegate() As Boolean
    Public Delegate Sub mdlCloseActionDelegate()
    Public Delegate Sub mdlCompletedDelegate()
    Public Delegate Function mdlMessageBoxExDelegate(ByVal pstrMessage As String,
                                                     pbooYesNo As Boolean,
                                                     ByVal pStyle As MsgBoxStyle) As MsgBoxResult
    Private Delegate Sub mdlSetMessageDelegate(ByVal pstrValue As String)
    Public Delegate Sub mdlSetProgressBytesDelegate(ByVal plngMax As ULong, ByVal plngValue As ULong)
    Public Delegate Sub mdlSetProgressFilesDelegate(ByVal pstrMessage As String,
                                                    ByVal pintMax As Integer, ByVal pintValue As Integer)

End Class
