Imports System.IO
Imports Xunit

' These tests change the working folder and environment variables, and the log tests count
' entries: nothing runs in parallel.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ProcessesTests

    ''' <summary>
    ''' Each call makes a unique temporary folder, so tests never share files. The folder is not
    ''' deleted afterwards.
    ''' </summary>
    Friend Shared Function NewFolder() As String
        Dim Folder As String = Path.Combine(Path.GetTempPath(), "sydadex" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Folder)
        Return Folder
    End Function

    Private Shared Function Executable(FullFileName As String) As String
        ' Waits for chmod to finish, so the file can be run, or listed as a service, straight
        ' away.
        Process.Start("chmod", "+x " & FullFileName).WaitForExit()
        Return FullFileName
    End Function

    <Fact>
    Public Sub ParsesCommandLine()
        ' The empty argument is dropped and a bare word becomes a key with "True". Only the first
        ' ':' splits, so the URL keeps its own colon.
        Dim Parametri = Processes.GetCommandLineParameters(Array.AsReadOnly({"/DB:prod", "VERBOSE", "", "/URL:http://x"}))
        Assert.Equal(3, Parametri.Count)
        Assert.Equal("prod", Parametri("DB"))
        Assert.Equal("True", Parametri("VERBOSE"))
        Assert.Equal("http://x", Parametri("URL"))
        ' Nothing gives an empty dictionary instead of throwing.
        Assert.Equal(0, Processes.GetCommandLineParameters(Nothing).Count)
    End Sub

    <Fact>
    Public Sub RunsExternalCommand()
        Dim Folder As String = NewFolder()
        Dim Script As String = Path.Combine(Folder, "scrivi.sh")
        ' The script writes to a relative file name. Finding that file in Folder shows that the
        ' command ran with the script's folder as its working folder.
        File.WriteAllText(Script, "#!/bin/sh" & vbLf & "echo ""$1"" > scritto.txt" & vbLf)
        Assert.True(Processes.ExecExtCmd(Executable(Script), CmdParams:="ciao"))
        Assert.Equal("ciao", File.ReadAllText(Path.Combine(Folder, "scritto.txt")).Trim)
        ' A missing file gives False, while an empty command gives True.
        Assert.False(Processes.ExecExtCmd(Path.Combine(Folder, "manca.sh")))
        Assert.True(Processes.ExecExtCmd(""))
    End Sub

    <Fact>
    Public Sub FindsAndKillsRunningProgram()
        ' A random name for a copy of sleep means no other process can match it when searching or
        ' killing by name.
        Dim Nome As String = "slp" & Guid.NewGuid.ToString("N").Substring(0, 10)
        Dim Programma As String = Path.Combine(NewFolder(), Nome)
        File.Copy("/bin/sleep", Programma)
        Using Avviato As Process = Process.Start(Executable(Programma), "60")
            ' Gives the process time to start before the search for it.
            Threading.Thread.Sleep(300)
            Assert.True(Processes.InEsecuzione(Programma))
            Processes.killprocess(Nome)
            ' killprocess takes the bare name, and InEsecuzione the full path. WaitForExit returns
            ' True only if the kill ended the process within five seconds.
            Assert.True(Avviato.WaitForExit(5000))
        End Using
        Assert.False(Processes.InEsecuzione(Programma))
        Dim Questo As String = Process.GetCurrentProcess().MainModule.FileName
        ' The test runner has no earlier instance, so False and a zero handle are expected.
        Assert.False(Processes.CheckPrevInstance(Questo))
        Assert.Equal(IntPtr.Zero, Processes.GetPrevInstanceHandle(Questo))
    End Sub

    <Fact>
    Public Sub ServicesFromScripts()
        Dim Folder As String = NewFolder()
        ' The script records start by creating a file beside itself and answers status with test
        ' -f. Status therefore exits non-zero until start has run.
        File.WriteAllText(Path.Combine(Folder, "demo"), "#!/bin/sh" & vbLf & "case ""$1"" in start) touch ""$0.on"";; status) test -f ""$0.on"";; esac" & vbLf)
        Executable(Path.Combine(Folder, "demo"))
        ' ServiceController reads the services folder from this variable on every call. Finally
        ' clears it, so later tests see the default folder.
        Environment.SetEnvironmentVariable("SERVICES_DIR", Folder)
        Try
            Assert.True(Processes.ServiceExist("demo"))
            Assert.False(Processes.ServiceExist("altro"))
            Assert.Equal(ServiceProcess.ServiceControllerStatus.Stopped, Processes.GetServiceStatus("demo"))
            Processes.StartService("demo")
            Assert.Equal(ServiceProcess.ServiceControllerStatus.Running, Processes.GetServiceStatus("demo"))
            ' A name with no script behind it throws rather than reporting Stopped.
            Assert.Throws(Of InvalidOperationException)(Function() Processes.GetServiceStatus("altro"))
        Finally
            Environment.SetEnvironmentVariable("SERVICES_DIR", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub VolumeSerialFromRepository()
        Dim Repository As String = Path.Combine(NewFolder(), "wmi.txt")
        ' Each line follows the Class;Property=Value form read by ManagementObjectSearcher, with
        ' one line per drive.
        File.WriteAllLines(Repository, {"Win32_LogicalDisk;DeviceID=C:;VolumeSerialNumber=1A2B3C4D",
                                        "Win32_LogicalDisk;DeviceID=D:;VolumeSerialNumber=5E6F7A8B"})
        Environment.SetEnvironmentVariable("WMI_REPOSITORY", Repository)
        Try
            Assert.Equal("1A2B3C4D", Processes.GetVolumeSerialNumber("C"c))
            Assert.Equal("5E6F7A8B", Processes.GetVolumeSerialNumber("D"c))
            ' A drive with no line gives an empty string.
            Assert.Equal("", Processes.GetVolumeSerialNumber("E"c))
        Finally
            Environment.SetEnvironmentVariable("WMI_REPOSITORY", Nothing)
        End Try
    End Sub

End Class
