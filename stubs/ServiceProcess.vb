' Stand-in for the Windows service control manager (System.ServiceProcess), compiled into the
' library when it is not built on Windows. The services are those of this machine as Debian keeps
' them: each executable script in the folder named by SERVICES_DIR, or /etc/init.d, is a service
' named after its file, asked with "script status" and started with "script start".
Namespace Global.System.ServiceProcess

    Public Enum ServiceControllerStatus
        Stopped = 1
        StartPending = 2
        StopPending = 3
        Running = 4
        ContinuePending = 5
        PausePending = 6
        Paused = 7
    End Enum

    Friend Class ServiceController
        Implements IDisposable

        Private Declare Function access Lib "libc" (Path As String, Mode As Integer) As Integer

        Public ReadOnly Property ServiceName As String

        Public Sub New(Name As String)
            ServiceName = Name
        End Sub

        Private Shared Function Folder() As String
            Return If(Environment.GetEnvironmentVariable("SERVICES_DIR"), "/etc/init.d")
        End Function

        ''' <summary>
        ''' X_OK (1): the script may be executed.
        ''' </summary>
        Private Shared Function IsService(FullFileName As String) As Boolean
            Return IO.File.Exists(FullFileName) AndAlso access(FullFileName, 1) = 0
        End Function

        ''' <summary>
        ''' Runs the script with Verb and waits for it; a name with no script throws, as Windows
        ''' does for a service that is not installed.
        ''' </summary>
        Private Function Run(Verb As String) As Integer
            Dim Script As String = IO.Path.Combine(Folder(), ServiceName)
            If Not IsService(Script) Then Throw New InvalidOperationException(String.Format("Service {0} was not found on computer '.'.", ServiceName))
            Using Proc As Process = Process.Start(New ProcessStartInfo(Script, Verb) With {.UseShellExecute = False})
                Proc.WaitForExit()
                Return Proc.ExitCode
            End Using
        End Function

        Public ReadOnly Property Status As ServiceControllerStatus
            Get
                Return If(Run("status") = 0, ServiceControllerStatus.Running, ServiceControllerStatus.Stopped)
            End Get
        End Property

        Public Sub Start()
            Dim ExitCode As Integer = Run("start")
            If ExitCode <> 0 Then Throw New InvalidOperationException(String.Format("Cannot start service {0} on computer '.' (exit code {1}).", ServiceName, ExitCode))
        End Sub

        Public Shared Function GetServices() As ServiceController()
            If Not IO.Directory.Exists(Folder()) Then Return {}
            Return IO.Directory.GetFiles(Folder()).Where(AddressOf IsService).Select(Function(F) New ServiceController(IO.Path.GetFileName(F))).ToArray
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

End Namespace
