Imports System.Diagnostics

''' <summary>
''' Starts the built SelvoNor.exe as a user does, under the display of the run, with the device
''' stand-in serving the device folders made in a temporary folder.
''' </summary>
Public Class AppRun
    Implements IDisposable

    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "SelvoNorTest" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Pc As String = Path.Combine(Root, "pc")
    Private ReadOnly App As String = Path.Combine(Root, "app")
    Private ReadOnly Started As New List(Of Process)

    Public Sub New()
        ' Main reads an argument beginning with /M, /B, /O or /P as that switch, the program's
        ' own path too, so the program runs from a copy of its output folder under /tmp.
        Dim built As String = AppDomain.CurrentDomain.BaseDirectory.Replace(
            Path.Combine("tests", "SelvoNor.Tests", "bin"), Path.Combine("src", "bin"))
        Directory.CreateDirectory(Pc)
        Directory.CreateDirectory(App)
        For Each f As String In Directory.GetFiles(built)
            File.Copy(f, Path.Combine(App, Path.GetFileName(f)))
        Next
    End Sub

    ''' <summary>Makes files on the devices, each holding its own path; a name ending in / is a folder.</summary>
    Public Sub Device(ParamArray names() As String)
        For Each name As String In names
            Dim p As String = DevicePath(name)
            Directory.CreateDirectory(Path.GetDirectoryName(p))
            If Not name.EndsWith("/") Then File.WriteAllText(p, name)
        Next
    End Sub

    Public Function DevicePath(name As String) As String
        Return Path.Combine(Root, "devices", name)
    End Function

    Public Shared Function Names(folder As String) As String()
        Return Directory.GetFileSystemEntries(folder).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f, StringComparer.Ordinal).ToArray()
    End Function

    Public Function Start(ParamArray args() As String) As Process
        Dim info As New ProcessStartInfo("mono", String.Join(" ", {Path.Combine(App, "SelvoNor.exe")}.Concat(args).Select(Function(a) "'" & a & "'")))
        info.UseShellExecute = False
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        info.EnvironmentVariables("SELVONOR_DEVICES") = Path.Combine(Root, "devices")
        info.EnvironmentVariables("HOME") = Root
        Started.Add(Process.Start(info))
        Return Started.Last()
    End Function

    Public Function Run(ParamArray args() As String) As Integer
        Return Finish(Start(args))
    End Function

    ''' <summary>The exit code as the shell sees it: -1 is 255.</summary>
    Public Shared Function Finish(p As Process) As Integer
        If Not p.WaitForExit(60000) Then
            p.Kill()
            Throw New TimeoutException("SelvoNor.exe did not end")
        End If
        Return p.ExitCode
    End Function

    ''' <summary>Clicks the shown button whose text is given, once it shows.</summary>
    Public Shared Sub Click(text As String)
        XDoTool("search --sync --onlyvisible --name '^" & text & "$' mousemove --window %1 10 10 click 1")
    End Sub

    ''' <summary>Runs xdotool on the display of the run, waiting at most 30 seconds, and gives what it printed.</summary>
    Public Shared Function XDoTool(command As String) As String
        Dim info As New ProcessStartInfo("timeout", "30 xdotool " & command)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        Dim tool As Process = Process.Start(info)
        Dim output As String = tool.StandardOutput.ReadToEnd()
        tool.WaitForExit()
        Assert.True(tool.ExitCode = 0, "xdotool " & command)
        Return output
    End Function

    ''' <summary>A run that a failed test left waiting is ended with it.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p As Process In Started.Where(Function(s) Not s.HasExited)
            p.Kill()
            p.WaitForExit()
        Next
        Directory.Delete(Root, True)
    End Sub
End Class
