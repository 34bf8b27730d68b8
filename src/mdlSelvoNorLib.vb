' Drives a native library for browsing and transferring objects on a portable device. Each Mtp
' wrapper forwards to a P/Invoke entry point that returns nothing, and the MtpEx functions then
' read MtpGetStatus to decide success and build a user-facing message. Listings come back as
' tab-separated UTF-8 work files, which the MtpEx lookups parse line by line while walking a
' backslash path from the "DEVICE" root, one GetObjects call per segment. Uploads and downloads
' run the native call on a background task while the calling thread polls status every 100 ms,
' pushes byte progress to the form and forwards abort requests. Status is read after the call that
' set it, so each native call is followed by its own GetStatus.
Option Explicit On
Imports System.Collections.Generic
Imports System.Text
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

''' <summary>
''' Thin wrappers over the native SelvoNorLib calls. The native entry points return nothing, so each
''' call is followed by MtpGetStatus to learn whether it succeeded.
''' </summary>
Module mdlSelvoNorLib

    ''' <summary>
    ''' Every import uses Unicode marshalling and stdcall, so string arguments reach the native side
    ''' as UTF-16 and the declared Sub bodies stay empty.
    ''' </summary>
    <DllImport(DLL_PATH, EntryPoint:="SelvoNor_Initialize", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.StdCall)>
    Private Sub mdlInitialize()
    End Sub

    <DllImport(DLL_PATH, EntryPoint:="SelvoNor_Finalize", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.StdCall)>
    Private Sub mdlFinalize()
    End Sub

    <DllImport(DLL_PATH, EntryPoint:="SelvoNor_ClearStatus", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.StdCall)>
    Private Sub mdlClearStatus()
    End Sub
    ''' <summary>
    ''' Result of GetStatus: the upload and download loops treat STATE_Normal as still running and
    ''' any other value as finished, and MtpEx_OpenDevice maps STATE_Exclamation to
    ''' device-not-found.
    ''' </summary>
    Public Enum ENUM_STATE
        STATE_Normal       ' 0:通常
        STATE_Success      ' 1:成功
        STATE_Exclamation  ' 2:警告
        STATE_Critical     ' 3:エラー
    End Enum

    ''' <summary>
    ''' The native side writes its error text into the caller's StringBuilder; the HRESULT, position
    ''' and size come back through the ByRef arguments.
    ''' </summary>
    <DllImport(DLL_PATH, EntryPoint:="SelvoNor_GetStatus", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.StdCall)>
    Private Function mdlGetStatus(ByRef plngHResult As Long,
                          ByRef plngPos As ULong,
                          ByRef plngFileSize As ULong,
                          ByVal pstrErrorMessage As StringBuilder) As ENUM_STATE
    End Function
    <DllImport(DLL_PATH, EntryPoint:="SelvoNor_GetDevices", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.StdCall)>
    Private Sub mdlGetDevices(
        ByVal pstrOutputFile As String)
    End Sub

    <DllImport(DLL_PATH, EntryPoint:="SelvoNor_OpenDevice", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.StdCall)>
    Private Sub mdlOpenDevice(
        ByVal pstrDeviceId As String)
    End Sub

    <DllImport(DLL_PATH, EntryPoint:="SelvoNor_CloseDevice", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.StdCall)>
    Private Sub mdlCloseDevice()
    End Sub

    <DllImport(DLL_PATH, EntryPoint:="SelvoNor_GetObjects", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.StdCall)>
    Private Sub mdlGetObjects(
        ByVal pstrParentId As String,
        ByVal pstrOutputFile As String)
    End Sub

    <DllImport(DLL_PATH, EntryPoint:="SelvoNor_DownloadFile", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.StdCall)>
    Private Sub mdlDownloadFile(
        ByVal pstrObjectId As String,
        ByVal pstrDestPcFile As String)
    End Sub

    <DllImport(DLL_PATH, EntryPoint:="SelvoNor_CreateFolder", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.StdCall)>
    Private Sub mdlCreateFolder(
        ByVal pstrParentId As String,
        ByVal pstrName As String)
    End Sub

    <DllImport(DLL_PATH, EntryPoint:="SelvoNor_RemoveObject", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.StdCall)>
    Private Sub mdlRemoveObject(
        ByVal pstrObjectId As String)
    End Sub

    <DllImport(DLL_PATH, EntryPoint:="SelvoNor_UploadFile", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.StdCall)>
    Private Sub mdlUploadFile(
        ByVal pstrParentId As String,
        ByVal pstrName As String,
        ByVal pstrSourcePcFile As String)
    End Sub

    <DllImport(DLL_PATH, EntryPoint:="SelvoNor_RenameObject", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.StdCall)>
    Private Sub mdlRenameObject(
        ByVal pstrObjectId As String,
        ByVal pstrNewName As String)
    End Sub

    <DllImport(DLL_PATH, EntryPoint:="SelvoNor_Abort", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.StdCall)>
    Private Sub mdlAbort()
    End Sub

    ''' <summary>
    ''' Referenced by every DllImport above; as a bare file name it is located through the normal
    ''' DLL search order on the first call.
    ''' </summary>
    Public Const DLL_PATH As String = "SelvoNorLib.DLL"

    Public Sub MtpInitialize()
        mdlInitialize()
    End Sub

    Public Sub MtpFinalize()
        mdlFinalize()
    End Sub

    Public Sub MtpClearStatus()
        mdlClearStatus()
    End Sub
    Public Function MtpGetStatus(
                                ByRef plngHResult As Long,
                                ByRef plngPos As ULong,
                                ByRef plngFileSize As ULong,
                                ByRef pstrErrorMessage As String) As ENUM_STATE
        ' A 1024-character buffer is offered to the native call, and its text is copied out to the
        ' ByRef string afterwards.
        Dim lsbErrorMessage As StringBuilder = New StringBuilder(1024)
        Dim objRet As ENUM_STATE

        objRet = mdlGetStatus(plngHResult, plngPos, plngFileSize, lsbErrorMessage)
        pstrErrorMessage = lsbErrorMessage.ToString()

        Return objRet
    End Function

    Public Sub MtpGetDevices(ByVal strOutputFile As String)
        mdlGetDevices(strOutputFile)
    End Sub

    Public Sub MtpOpenDevice(ByVal pstrDeviceId As String)
        mdlOpenDevice(pstrDeviceId)
    End Sub

    Public Sub MtpCloseDevice()
        mdlCloseDevice()
    End Sub

    Public Sub MtpGetObjects(ByVal pstrParentId As String, ByVal pstrOutputFile As String)
        mdlGetObjects(pstrParentId, pstrOutputFile)
    End Sub

    Public Sub MtpDownloadFile(ByVal pstrObjectId As String, ByVal pstrDestPcFile As String)
        mdlDownloadFile(pstrObjectId, pstrDestPcFile)
    End Sub

    Public Sub MtpCreateFolder(ByVal pstrParentId As String, ByVal pstrName As String)
        mdlCreateFolder(pstrParentId, pstrName)
    End Sub

    Public Sub MtpRemoveObject(ByVal pstrObjectId As String)
        mdlRemoveObject(pstrObjectId)
    End Sub

    Public Sub MtpUploadFile(ByVal pstrParentId As String, ByVal pstrName As String, ByVal pstrSourcePcFile As String)
        mdlUploadFile(pstrParentId, pstrName, pstrSourcePcFile)
    End Sub

    Public Sub MtpRenameObject(ByVal pstrObjectId As String, ByVal pstrNewName As String)
        mdlRenameObject(pstrObjectId, pstrNewName)
    End Sub

    Public Sub MtpAbort()
        mdlAbort()
    End Sub
    ''' <summary>
    ''' Resolves the device named by the first path segment to its id and opens it; the rest of the
    ''' path is ignored here. Example: for "Phone\Internal\DCIM" it looks for a device-list line
    ''' whose second tab field is exactly "Phone". Returns False with pstrErrorMessage set when no
    ''' device matches, the listing fails or the open fails.
    ''' </summary>
    Public Function MtpEx_OpenDevice(ByVal pstrWorkFile As String,
                                     ByVal pstrPath As String,
                                     ByRef pstrDeviceId As String,
                                     ByRef pstrErrorMessage As String) As Boolean
        Dim objPathList() As String = Split(pstrPath, "\")
        Dim objRecord() As String = Nothing
        Dim strDeviceId As String = ""
        Dim strMessage As String = ""
        Dim lngTransferredBytes As ULong = 0
        Dim lngTotalBytes As ULong = 0
        Dim enmState As ENUM_STATE
        Dim lngHResult As Long
        'デバイスを開く
        MtpGetDevices(pstrWorkFile)
        ' The device list is written to pstrWorkFile as lines of id and name in tab fields 0 and
        ' 1.
        enmState = MtpGetStatus(lngHResult, lngTransferredBytes, lngTotalBytes, strMessage)

        If enmState = ENUM_STATE.STATE_Success Then
            Using objReader As System.IO.StreamReader = New System.IO.StreamReader(pstrWorkFile, System.Text.Encoding.GetEncoding("UTF-8"))
                ' The loop does not stop on a match, so if two devices share the name, the last
                ' one listed is chosen.
                Do While Not objReader.EndOfStream
                    objRecord = Split(objReader.ReadLine(), vbTab)
                    ' A line with fewer than two tab-separated fields makes this index throw, and
                    ' nothing in this function catches it.
                    If objRecord(1).Equals(objPathList(0)) Then
                        strDeviceId = objRecord(0)
                    End If
                Loop
            End Using
            If strDeviceId.Equals("") Then
                pstrErrorMessage = My.Resources.R020_DeviceNotFound
            End If
        ElseIf enmState = ENUM_STATE.STATE_Exclamation Then
            pstrErrorMessage = My.Resources.R020_DeviceNotFound
        Else
            ' The generic message appends the native text and the HRESULT in hex; for example,
            ' lngHResult = 255 shows as "( RET = 0xFF )".
            pstrErrorMessage = My.Resources.R021_UnexpectedError & vbCrLf & strMessage & " ( RET = 0x" & Hex$(lngHResult) & " )"
        End If

        ' Reached in all three cases above; each failure case has already set pstrErrorMessage.
        If strDeviceId.Equals("") Then
            Return False
        End If
        ' pstrDeviceId is written only after the open succeeds, so on False the caller's value is
        ' left untouched.
        MtpOpenDevice(strDeviceId)
        enmState = MtpGetStatus(lngHResult, lngTransferredBytes, lngTotalBytes, strMessage)

        If enmState = ENUM_STATE.STATE_Success Then
            pstrDeviceId = strDeviceId
            Return True
        Else
            pstrErrorMessage = My.Resources.R021_UnexpectedError & vbCrLf & strMessage & " ( RET = 0x" & Hex$(lngHResult) & " )"
            Return False
        End If


    End Function

    ''' <summary>
    ''' Walks the path below the device to the object id of its last segment and reports whether
    ''' that entry is a folder. Segment 0, the device name, is skipped, and listing starts from the
    ''' "DEVICE" root. Example: "Phone\DCIM\a.jpg" lists DEVICE's children to find DCIM, then DCIM's
    ''' children to find a.jpg. With a single-segment path the loop never runs, and "DEVICE" is
    ''' returned with pbooFolder False.
    ''' </summary>
    Public Function MtpEx_GetObjectId(ByVal pstrWorkFile As String,
                                      ByVal pstrPath As String,
                                      ByRef pstrObjectId As String,
                                      ByRef pbooFolder As Boolean,
                                      ByRef pstrErrorMessage As String) As Boolean

        Dim objPathList() As String = Split(pstrPath, "\")
        Dim objRecord() As String = Nothing
        Dim strParentId As String = ""
        Dim strMessage As String = ""
        Dim lngTransferredBytes As ULong = 0
        Dim lngTotalBytes As ULong = 0
        Dim enmState As ENUM_STATE
        Dim lngHResult As Long
        Dim booFolder As Boolean = False


        'PATHから対象のFolder/FileのObjectIdを特定する
        strParentId = "DEVICE"
        For i As Integer = 1 To objPathList.Count - 1
            MtpGetObjects(strParentId, pstrWorkFile)
            ' Cleared before the status check so that a name missing from the listing leaves it
            ' empty and triggers the not-found return.
            strParentId = ""
            enmState = MtpGetStatus(lngHResult, lngTransferredBytes, lngTotalBytes, strMessage)

            If enmState = ENUM_STATE.STATE_Success Then
                Using objReader As System.IO.StreamReader = New System.IO.StreamReader(pstrWorkFile, System.Text.Encoding.GetEncoding("UTF-8"))
                    Do While Not objReader.EndOfStream
                        objRecord = Split(objReader.ReadLine(), vbTab)
                        ' Object-list lines hold id, type and name in fields 0, 1 and 2; names are
                        ' compared exactly and case-sensitively, and the first match wins.
                        If objRecord(2).Equals(objPathList(i)) Then
                            strParentId = objRecord(0)
                            ' Only the final segment's type is recorded; intermediate segments are
                            ' followed whether or not they are folders.
                            If i = objPathList.Count - 1 AndAlso objRecord(1).Equals("FOLDER") Then
                                booFolder = True
                            End If
                            Exit Do
                        End If
                    Loop
                End Using
                If strParentId.Equals("") Then
                    pstrErrorMessage = My.Resources.R022_FolderNotFound
                    Return False
                End If
            Else
                pstrErrorMessage = My.Resources.R021_UnexpectedError & vbCrLf & strMessage & " ( RET = 0x" & Hex$(lngHResult) & " )"
                Return False
            End If

        Next

        pstrObjectId = strParentId
        pbooFolder = booFolder
        Return True

    End Function


    ''' <summary>
    ''' Returns the raw tab-separated lines from the folder named by pstrPath whose names match the
    ''' wildcard pattern, keeping folders, files or both as the flags say. It loops one step further
    ''' than MtpEx_GetObjectId: steps 1 to Count-1 descend the same way, and step Count lists the
    ''' final folder's children and filters them. Example: "Phone\DCIM" with "*.jpg" finds DCIM's id
    ''' at i=1, then keeps the jpg names at i=2. Lines are added only on the last step, so any
    ''' failure returns an empty array, told apart from an empty folder only by pstrErrorMessage
    ''' being set.
    ''' </summary>
    Public Function MtpEx_GetObjectRecords(ByVal pstrWorkFile As String,
                                           ByVal pstrPath As String,
                                           ByVal pstrPattern As String,
                                           ByVal pbooFolder As Boolean,
                                           ByVal pbooFile As Boolean,
                                           ByRef pstrErrorMessage As String) As String()

        Dim objPathList() As String = Split(pstrPath, "\")
        Dim objRecord() As String = Nothing
        Dim strParentId As String = ""
        Dim strMessage As String = ""
        Dim lngTransferredBytes As ULong = 0
        Dim lngTotalBytes As ULong = 0
        Dim enmState As ENUM_STATE
        Dim lngHResult As Long
        Dim lstRecord As New List(Of String)
        Dim strLine As String = ""

        lstRecord.Clear()

        '引数、Pathから対象のFolderを特定する処理
        strParentId = "DEVICE"
        For i As Integer = 1 To objPathList.Count
            MtpGetObjects(strParentId, pstrWorkFile)
            strParentId = ""
            ' On the last step the folder is already found. "OK" stops the empty-parent check
            ' below from reporting it as missing when it has no children.
            If i = objPathList.Count Then strParentId = "OK"
            enmState = MtpGetStatus(lngHResult, lngTransferredBytes, lngTotalBytes, strMessage)

            If enmState = ENUM_STATE.STATE_Success Then
                Using objReader As System.IO.StreamReader = New System.IO.StreamReader(pstrWorkFile, System.Text.Encoding.GetEncoding("UTF-8"))
                    Do While Not objReader.EndOfStream
                        strLine = objReader.ReadLine()
                        objRecord = Split(strLine, vbTab)
                        ' On the last step every line is a candidate.
                        If i = objPathList.Count Then
                            '最後のフォルダの場合
                            If (Not pbooFolder) And objRecord(1).Equals("FOLDER") Then Continue Do
                            ' Lines whose type is neither FOLDER nor FILE pass both checks and go
                            ' on to the pattern test.
                            If (Not pbooFile) And objRecord(1).Equals("FILE") Then Continue Do

                            ' ワイルドカードのPATTERNに合致した場合リストに追加
                            If mdlPatternIsMatch(pstrPattern, objRecord(2)) Then
                                lstRecord.Add(strLine)
                            End If

                        Else
                            If objRecord(2).Equals(objPathList(i)) Then
                                strParentId = objRecord(0)
                                Exit Do
                            End If

                        End If
                    Loop
                End Using
                ' An empty id means a segment was not found.
                If strParentId.Equals("") Then
                    pstrErrorMessage = My.Resources.R022_FolderNotFound
                    ' Exit For rather than Return, so the empty list goes out through the single
                    ' return below.
                    Exit For
                End If
            Else
                pstrErrorMessage = My.Resources.R021_UnexpectedError & vbCrLf & strMessage & " ( RET = 0x" & Hex$(lngHResult) & " )"
                Exit For
            End If

        Next
        Return lstRecord.ToArray


    End Function
    'ワイルドカード合致処理
    Private Function mdlPatternIsMatch(ByVal pstrPattern As String, ByVal pstrValue As String) As Boolean
        ' The regex is rebuilt and parsed on every call, which means once per listed line.
        Return Regex.IsMatch(pstrValue, mdlGetMatchingString(pstrPattern))

    End Function
    ''' <summary>
    ''' Turns a wildcard pattern into an anchored regex: ? becomes any one character, * becomes any
    ''' run including empty, and every other character is escaped as a literal. Example: "IMG_??.*"
    ''' becomes "^IMG_..\..*$". An empty pattern yields "^$", which matches only an empty name.
    ''' </summary>
    Private Function mdlGetMatchingString(ByVal pstrPattern As String) As String
        Dim strRet As String = ""
        Dim strLetter As String = ""
        strRet = "^"
        For i As Integer = 0 To pstrPattern.Length - 1
            strLetter = pstrPattern.Substring(i, 1)
            Select Case strLetter
                Case "?"
                    strRet = strRet & "."
                Case "*"
                    strRet = strRet & ".*"
                Case Else
                    strRet = strRet & Regex.Escape(strLetter)
            End Select
        Next
        strRet = strRet & "$"

        Return strRet

    End Function

    ''' <summary>
    ''' Uploads a PC file under the given parent with the given name, blocking the calling thread
    ''' until the native status leaves STATE_Normal. The task is started but never awaited, so
    ''' completion is detected only through polling. pform supplies the abort flags and the progress
    ''' display, reached through Invoke so that form code runs on the form's thread.
    ''' </summary>
    Public Function MtpEx_UploadFile(ByVal pform As frmExecuteFunction,
                                     ByVal pstrParentId As String,
                                     ByVal pstrName As String,
                                     ByVal pstrSourcePcFile As String,
                                     ByRef pstrErrorMessage As String) As Boolean

        Dim strMessage As String = ""
        Dim lngTransferredBytes As ULong = 0
        Dim lngTotalBytes As ULong = 0
        Dim enmState As ENUM_STATE
        Dim lngHResult As Long
        Dim booInitialized As Boolean = False
        Dim booReturn As Boolean

        ' Must come before tsk.Start so the first poll cannot read a finished state left over from
        ' an earlier operation.
        MtpClearStatus()

        ' ファイル転送処理の実行とステータス表示
        Dim tsk As New System.Threading.Tasks.Task(
            Sub()
                MtpUploadFile(pstrParentId, pstrName, pstrSourcePcFile)
            End Sub
        )
        tsk.Start()
        Try

            Do

                ' 表示スレッドの場合の中止処理
                If (pform.mdlbooAbort) Then
                    ' mdlAbortAction runs on the form's thread and its result decides the outcome:
                    ' True commits the abort and tells the native side to stop, and anything else
                    ' clears the request so it is not raised again on the next pass.
                    If (pform.Invoke(New frmExecuteFunction.mdlAbortActionDelegate(AddressOf pform.mdlAbortAction)) = True) Then
                        pform.mdlbooAbortCommit = True ' 中止コミット済
                        ' 処理中止を設定
                        MtpAbort()
                    Else
                        pform.mdlbooAbort = False
                    End If
                End If

                ' The 100 ms wait comes before each status read, giving the task time to start;
                ' the loop ends on the first state other than STATE_Normal.
                Thread.Sleep(100)
                enmState = MtpGetStatus(lngHResult, lngTransferredBytes, lngTotalBytes, strMessage)
                If enmState <> ENUM_STATE.STATE_Normal Then Exit Do

                ' 初回はトータルサイズを0で初期化して進行状態を表示しない
                If Not booInitialized Then
                    ' Sent only on the first in-progress poll, with zero transferred, ahead of the
                    ' real count on the next line.
                    pform.Invoke(New frmExecuteFunction.mdlSetProgressBytesDelegate(AddressOf pform.mdlSetProgressBytes), {lngTotalBytes, CULng(0)})
                    booInitialized = True
                End If

                pform.Invoke(New frmExecuteFunction.mdlSetProgressBytesDelegate(AddressOf pform.mdlSetProgressBytes), {lngTotalBytes, lngTransferredBytes})

            Loop
            ' On success the progress is pushed as zero and then the final count, the same pair
            ' the loop sends on its first pass.
            If enmState = ENUM_STATE.STATE_Success Then
                pform.Invoke(New frmExecuteFunction.mdlSetProgressBytesDelegate(AddressOf pform.mdlSetProgressBytes), {lngTotalBytes, CULng(0)})
                pform.Invoke(New frmExecuteFunction.mdlSetProgressBytesDelegate(AddressOf pform.mdlSetProgressBytes), {lngTotalBytes, lngTransferredBytes})
                booReturn = True
            ElseIf lngHResult = &H80004005L And strMessage.Equals("StreamCopy:IStream:Write") Then
                pstrErrorMessage = My.Resources.R079_ExistSameFileName
                booReturn = False
            ElseIf strMessage.Equals("StreamCopy:Abort") Then
                pstrErrorMessage = strMessage
                booReturn = False
            Else
                pstrErrorMessage = My.Resources.R021_UnexpectedError & vbCrLf & strMessage & " ( RET = 0x" & Hex$(lngHResult) & " )"
                booReturn = False
            End If

        Catch ex As Exception
            ' An exception from Invoke or the status calls stops the native upload and is
            ' reported through pstrErrorMessage.
            MtpAbort()
            pstrErrorMessage = ex.Message
            booReturn = False
        Finally

            ' Runs on every exit path, including after an exception, and adds a 100 ms pause
            ' before returning.
            Threading.Thread.Sleep(100)
        End Try

        Return booReturn

    End Function

    ''' <summary>
    ''' Deletes one object on the calling thread and classifies the result from a single status
    ''' read, with no polling.
    ''' </summary>
    Public Function MtpEx_RemoveObject(ByVal pstrObjectId As String, ByRef pstrErrorMessage As String) As Boolean
        Dim strMessage As String = ""
        Dim lngTransferredBytes As ULong = 0
        Dim lngTotalBytes As ULong = 0
        Dim enmState As ENUM_STATE
        Dim lngHResult As Long

        MtpRemoveObject(pstrObjectId)

        enmState = MtpGetStatus(lngHResult, lngTransferredBytes, lngTotalBytes, strMessage)

        If enmState = ENUM_STATE.STATE_Success Then
            Return True
        ElseIf lngHResult = &H1 And strMessage.Equals("RemoveObject:IPortableDevice:Content:CLSID_PortableDevicePropVariantCollection:Delete:NOT S_OK") Then
            pstrErrorMessage = My.Resources.R078_ExistFileInThisFolder
            Return False
        Else
            pstrErrorMessage = My.Resources.R021_UnexpectedError & vbCrLf & strMessage & " ( RET = 0x" & Hex$(lngHResult) & " )"
            Return False
        End If

    End Function

    ''' <summary>
    ''' Follows the same polling, abort and progress flow as MtpEx_UploadFile, downloading the
    ''' object to pstrDestPcFile; the same-name check here compares a different HRESULT value.
    ''' </summary>
    Public Function MtpEx_DownloadFile(ByVal pform As frmExecuteFunction,
                                       ByVal pstrObjectId As String,
                                       ByVal pstrDestPcFile As String,
                                       ByRef pstrErrorMessage As String) As Boolean

        Dim strMessage As String = ""
        Dim lngTransferredBytes As ULong = 0
        Dim lngTotalBytes As ULong = 0
        Dim enmState As ENUM_STATE
        Dim lngHResult As Long
        Dim booInitialized As Boolean = False
        Dim booReturn As Boolean

        MtpClearStatus()

        ' ファイル転送処理の実行とステータス表示
        Dim tsk As New System.Threading.Tasks.Task(
            Sub()
                MtpDownloadFile(pstrObjectId, pstrDestPcFile)
            End Sub
        )
        tsk.Start()
        Try
            Do

                ' 表示スレッドの場合の中止処理
                If (pform.mdlbooAbort) Then
                    If (pform.Invoke(New frmExecuteFunction.mdlAbortActionDelegate(AddressOf pform.mdlAbortAction)) = True) Then
                        pform.mdlbooAbortCommit = True ' 中止コミット済
                        ' 処理中止を設定
                        MtpAbort()
                    Else
                        pform.mdlbooAbort = False
                    End If
                End If

                Thread.Sleep(100)
                enmState = MtpGetStatus(lngHResult, lngTransferredBytes, lngTotalBytes, strMessage)
                If enmState <> ENUM_STATE.STATE_Normal Then Exit Do

                ' 初回はトータルサイズを0で初期化して進行状態を表示しない
                If Not booInitialized Then
                    pform.Invoke(New frmExecuteFunction.mdlSetProgressBytesDelegate(AddressOf pform.mdlSetProgressBytes), {lngTotalBytes, CULng(0)})
                    booInitialized = True
                End If

                pform.Invoke(New frmExecuteFunction.mdlSetProgressBytesDelegate(AddressOf pform.mdlSetProgressBytes), {lngTotalBytes, lngTransferredBytes})

            Loop
            If enmState = ENUM_STATE.STATE_Success Then
                pform.Invoke(New frmExecuteFunction.mdlSetProgressBytesDelegate(AddressOf pform.mdlSetProgressBytes), {lngTotalBytes, CULng(0)})
                pform.Invoke(New frmExecuteFunction.mdlSetProgressBytesDelegate(AddressOf pform.mdlSetProgressBytes), {lngTotalBytes, lngTransferredBytes})
                booReturn = True
            ElseIf lngHResult = &H80030005L And strMessage.Equals("StreamCopy:IStream:Write") Then
                pstrErrorMessage = My.Resources.R079_ExistSameFileName
                booReturn = False
            ElseIf strMessage.Equals("StreamCopy:Abort") Then
                pstrErrorMessage = strMessage
                booReturn = False
            Else
                pstrErrorMessage = My.Resources.R021_UnexpectedError & vbCrLf & strMessage & " ( RET = 0x" & Hex$(lngHResult) & " )"
                booReturn = False
            End If

        Catch ex As Exception
            ' As in the upload, any exception aborts the native transfer and returns the
            ' exception's message.
            MtpAbort()
            pstrErrorMessage = ex.Message
            booReturn = False
        Finally

            Threading.Thread.Sleep(100)
        End Try

        Return booReturn

    End Function


    ''' <summary>
    ''' Creates a folder under pstrParentId from a single status read; this HRESULT and message pair
    ''' is reported as a folder that already exists.
    ''' </summary>
    Public Function MtpEx_CreateFolder(ByVal pstrParentId As String, ByVal pstrName As String, ByRef pstrErrorMessage As String) As Boolean
        Dim strMessage As String = ""
        Dim lngTransferredBytes As ULong = 0
        Dim lngTotalBytes As ULong = 0
        Dim enmState As ENUM_STATE
        Dim lngHResult As Long

        MtpCreateFolder(pstrParentId, pstrName)

        enmState = MtpGetStatus(lngHResult, lngTransferredBytes, lngTotalBytes, strMessage)

        If enmState = ENUM_STATE.STATE_Success Then
            Return True
        ElseIf lngHResult = &H80004005L And strMessage.Equals("CreateFolder:IPortableDevice:Content:CreateObjectWithPropertiesOnly") Then
            pstrErrorMessage = My.Resources.R077_ExistFolder
            Return False
        Else
            pstrErrorMessage = My.Resources.R021_UnexpectedError & vbCrLf & strMessage & " ( RET = 0x" & Hex$(lngHResult) & " )"
            Return False
        End If

    End Function

    ''' <summary>
    ''' Renames an object from a single status read; an HRESULT of 1 with the SetValues message is
    ''' reported through the same-name file resource.
    ''' </summary>
    Public Function MtpEx_RenameObject(ByVal pstrObjectId As String, ByVal pstrName As String, ByRef pstrErrorMessage As String) As Boolean
        Dim strMessage As String = ""
        Dim lngTransferredBytes As ULong = 0
        Dim lngTotalBytes As ULong = 0
        Dim enmState As ENUM_STATE
        Dim lngHResult As Long

        MtpRenameObject(pstrObjectId, pstrName)

        enmState = MtpGetStatus(lngHResult, lngTransferredBytes, lngTotalBytes, strMessage)

        If enmState = ENUM_STATE.STATE_Success Then
            Return True
        ElseIf lngHResult = &H1 And strMessage.Equals("RenameObject:IPortableDevice:Content:IPortableDeviceProperties:SetValues") Then
            pstrErrorMessage = My.Resources.R079_ExistSameFileName
            Return False
        Else
            pstrErrorMessage = My.Resources.R021_UnexpectedError & vbCrLf & strMessage & " ( RET = 0x" & Hex$(lngHResult) & " )"
            Return False
        End If

    End Function


End Module
