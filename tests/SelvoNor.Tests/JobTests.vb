' The program's windows share one display, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' One test a job, each through SelvoNor.exe started as a user starts it, on a device folder
''' served by the device stand-in; then the exit codes of the failures that the jobs rest on.
''' </summary>
Public Class JobTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new JobTests for each test, so every test gets its own temporary root,
    ''' program copy and device folder, and Dispose deletes them afterwards.
    ''' </summary>
    Private ReadOnly T As New AppRun()

    <Fact>
    Public Sub GetListWritesTheFoldersAndFilesThatMatchTheWildcard()
        T.Device("Phone/DCIM/a1.txt", "Phone/DCIM/abc.txt", "Phone/DCIM/b1.txt", "Phone/DCIM/a3.d/")
        ' The pattern a?.* needs an "a", exactly one character, then a dot. So a1.txt and the
        ' folder a3.d match, abc.txt fails because its third character is "c" rather than a dot,
        ' and b1.txt fails on its first letter.
        Assert.Equal(0, T.Run("/C:GL", "/D:PC\Phone\DCIM\a?.*", "/A:" & T.Pc & "\list.txt"))
        ' The lines are sorted because the order in which the program writes them is not what is
        ' checked; each line is a kind and a name joined by a tab.
        Assert.Equal({"FILE" & vbTab & "a1.txt", "FOLDER" & vbTab & "a3.d"},
                     File.ReadAllLines(Path.Combine(T.Pc, "list.txt")).OrderBy(Function(l) l).ToArray())
    End Sub

    <Fact>
    Public Sub DownloadCopiesTheMatchingFilesByTheTemplateAndReplacesOnlyWithO()
        T.Device("Phone/DCIM/x.txt", "Phone/DCIM/y.txt", "Phone/DCIM/z.jpg")
        ' <BASE_NAME> and <BASE_EXT> take the matched file's name and extension, so x.txt becomes
        ' x_copy.txt, while z.jpg never matches *.txt.
        Dim args() As String = {"/C:DL", "/D:PC\Phone\DCIM\*.txt", "/A:" & T.Pc & "\<BASE_NAME>_copy.<BASE_EXT>"}
        Dim copy As String = Path.Combine(T.Pc, "x_copy.txt")
        Assert.Equal(0, T.Run(args))
        Assert.Equal({"x_copy.txt", "y_copy.txt"}, AppRun.Names(T.Pc))
        ' Every device file holds its own device path, so this shows that the copy came from
        ' x.txt.
        Assert.Equal("Phone/DCIM/x.txt", File.ReadAllText(copy))

        File.WriteAllText(copy, "mine")
        ' Without /O, an existing target makes the run end with 4 and leaves the file unchanged.
        ' The same arguments with /O then replace it.
        Assert.Equal(4, T.Run(args))
        Assert.Equal("mine", File.ReadAllText(copy))
        Assert.Equal(0, T.Run(args.Concat({"/O"}).ToArray()))
        Assert.Equal("Phone/DCIM/x.txt", File.ReadAllText(copy))
    End Sub

    <Fact>
    Public Sub UploadCopiesTheMatchingPcFilesAndReplacesOnlyWithO()
        T.Device("Phone/Up/")
        File.WriteAllText(Path.Combine(T.Pc, "p1.dat"), "one")
        File.WriteAllText(Path.Combine(T.Pc, "p2.dat"), "two")
        File.WriteAllText(Path.Combine(T.Pc, "q.txt"), "three")
        ' Upload turns the direction around: /A matches the files on the PC and /D is the name
        ' template on the device, so q.txt is skipped.
        Dim args() As String = {"/C:UL", "/D:PC\Phone\Up\<BASE_NAME>.<BASE_EXT>", "/A:" & T.Pc & "\*.dat"}
        Assert.Equal(0, T.Run(args))
        Assert.Equal({"p1.dat", "p2.dat"}, AppRun.Names(T.DevicePath("Phone/Up")))
        Assert.Equal("two", File.ReadAllText(T.DevicePath("Phone/Up/p2.dat")))

        File.WriteAllText(Path.Combine(T.Pc, "p1.dat"), "new")
        Assert.Equal(4, T.Run(args))
        Assert.Equal("one", File.ReadAllText(T.DevicePath("Phone/Up/p1.dat")))
        Assert.Equal(0, T.Run(args.Concat({"/O"}).ToArray()))
        Assert.Equal("new", File.ReadAllText(T.DevicePath("Phone/Up/p1.dat")))
    End Sub

    <Fact>
    Public Sub RenameRenamesTheMatchingFilesByTheTemplate()
        T.Device("Phone/DCIM/r1.txt", "Phone/DCIM/r2.txt", "Phone/DCIM/keep.jpg")
        ' For a rename, /A is only the new name, with no folder.
        Assert.Equal(0, T.Run("/C:RN", "/D:PC\Phone\DCIM\r?.txt", "/A:<BASE_NAME>_old.<BASE_EXT>"))
        Assert.Equal({"keep.jpg", "r1_old.txt", "r2_old.txt"}, AppRun.Names(T.DevicePath("Phone/DCIM")))
        Assert.Equal("Phone/DCIM/r1.txt", File.ReadAllText(T.DevicePath("Phone/DCIM/r1_old.txt")))
    End Sub

    <Fact>
    Public Sub RemoveRemovesTheMatchingFilesAndNothingElse()
        T.Device("Phone/DCIM/a.txt", "Phone/DCIM/b.txt", "Phone/DCIM/keep.jpg", "Phone/DCIM/old.txt/", "Phone/DCIM/sub/c.txt")
        Assert.Equal(0, T.Run("/C:RM", "/D:PC\Phone\DCIM\*.txt"))
        ' old.txt is a folder that matches *.txt and is still kept, and the file in sub is not
        ' reached, so only files in the named folder are removed.
        Assert.Equal({"keep.jpg", "old.txt", "sub"}, AppRun.Names(T.DevicePath("Phone/DCIM")))
        Assert.Equal({"c.txt"}, AppRun.Names(T.DevicePath("Phone/DCIM/sub")))
    End Sub

    <Fact>
    Public Sub CreateFolderCreatesItOnceAndThenEndsWith4()
        T.Device("Phone/DCIM/")
        Assert.Equal(0, T.Run("/C:CF", "/D:PC\Phone\DCIM", "/A:New"))
        Assert.True(Directory.Exists(T.DevicePath("Phone/DCIM/New")))
        Assert.Equal(4, T.Run("/C:CF", "/D:PC\Phone\DCIM", "/A:New"))
    End Sub

    <Fact>
    Public Sub AMissingDeviceEndsWith2AndAMissingFolderOrMatchWith3()
        T.Device("Phone/DCIM/a.txt")
        Dim list As String = "/A:" & T.Pc & "\list.txt"
        Assert.Equal(2, T.Run("/C:GL", "/D:PC\Tablet\DCIM\*", list))
        ' A missing folder and a folder with no match both end with 3, while an unknown device
        ' ends with 2.
        Assert.Equal(3, T.Run("/C:GL", "/D:PC\Phone\Music\*", list))
        Assert.Equal(3, T.Run("/C:DL", "/D:PC\Phone\DCIM\*.zip", "/A:" & T.Pc & "\<BASE_NAME>"))
    End Sub

    <Fact>
    Public Sub RenameOntoAnExistingNameEndsWith4AndLeavesBoth()
        T.Device("Phone/DCIM/a.txt", "Phone/DCIM/a_old.txt")
        ' A clash with an existing name ends with 4, and the contents of both files show that
        ' neither was moved or overwritten.
        Assert.Equal(4, T.Run("/C:RN", "/D:PC\Phone\DCIM\a.txt", "/A:<BASE_NAME>_old.<BASE_EXT>"))
        Assert.Equal("Phone/DCIM/a.txt", File.ReadAllText(T.DevicePath("Phone/DCIM/a.txt")))
        Assert.Equal("Phone/DCIM/a_old.txt", File.ReadAllText(T.DevicePath("Phone/DCIM/a_old.txt")))
    End Sub

    <Fact>
    Public Sub AMissingSwitchShowsTheErrorDialogAndEndsWith1()
        ' Each argument set leaves out exactly one of /C, /D and /A. The error dialog must be
        ' clicked before the process can end.
        For Each args() As String In {({"/D:PC\Phone\DCIM\*", "/A:x"}), ({"/C:GL", "/A:x"}), ({"/C:DL", "/D:PC\Phone\DCIM\*"})}
            Dim p As Process = T.Start(args)
            AppRun.Click("OK")
            Assert.Equal(1, AppRun.Finish(p))
        Next
    End Sub

    <Fact>
    Public Sub WithMTheStartPanelAsksFirst()
        T.Device("Phone/DCIM/")
        Dim p As Process = T.Start("/C:CF", "/D:PC\Phone\DCIM", "/A:New", "/M")
        ' Answering No at the start panel ends with -1, which the shell sees as 255, and the
        ' folder is never made.
        AppRun.Click("No")
        Assert.Equal(255, AppRun.Finish(p))
        Assert.False(Directory.Exists(T.DevicePath("Phone/DCIM/New")))

        p = T.Start("/C:CF", "/D:PC\Phone\DCIM", "/A:New", "/M")
        AppRun.Click("Yes")
        ' After Yes the job runs, and a further OK dialog has to be closed before the exit code 0
        ' is given.
        AppRun.Click("OK")
        Assert.Equal(0, AppRun.Finish(p))
        Assert.True(Directory.Exists(T.DevicePath("Phone/DCIM/New")))
    End Sub

    <Fact>
    Public Sub TheWindowOpensWhereItWasLeftTheRunBefore()
        T.Device("Phone/DCIM/")
        Dim args() As String = {"/C:CF", "/D:PC\Phone\DCIM", "/A:New", "/M"}
        Dim p As Process = T.Start(args)
        AppRun.XDoTool("search --sync --onlyvisible --name ' Ver' windowmove %1 60 45")
        AppRun.Click("No")
        Assert.Equal(255, AppRun.Finish(p))

        p = T.Start(args)
        ' This is a new process, so the position 60,45 has to have been kept from the earlier run
        ' under the same temporary root.
        Assert.Contains("Position: 60,45 ", AppRun.XDoTool("search --sync --onlyvisible --name ' Ver' getwindowgeometry %1"))
        AppRun.Click("No")
        Assert.Equal(255, AppRun.Finish(p))
    End Sub

    <Fact>
    Public Sub WithBAbortAnsweredYesStopsBetweenFilesAndLeavesTheRest()
        ' The names run from f10 to f39, thirty files with two-digit numbers.
        T.Device(Enumerable.Range(10, 30).Select(Function(n) "Phone/Many/f" & n & ".txt").ToArray())
        Dim p As Process = T.Start("/C:DL", "/D:PC\Phone\Many\*", "/A:" & T.Pc & "\<BASE_NAME>.<BASE_EXT>", "/B")
        AppRun.Click("Abort")
        AppRun.Click("Yes")
        Assert.Equal(255, AppRun.Finish(p))
        ' Aborting between files leaves at least one file uncopied and every source file still in
        ' place.
        Assert.InRange(AppRun.Names(T.Pc).Length, 0, 29)
        Assert.Equal(30, AppRun.Names(T.DevicePath("Phone/Many")).Length)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        T.Dispose()
    End Sub
End Class
