Imports System.IO
Imports System.ServiceProcess

Public Class Processes

    ''' <summary>
    ''' Esegui una sola instance del processo
    ''' </summary>
    ''' <param name="FullFileName">Full File Path</param>
    ''' <returns>Booleano</returns>
    ''' <remarks></remarks>
    Public Shared Function InEsecuzione(ByVal FullFileName As String) As Boolean

        Return (Process.GetProcessesByName(Path.GetFileNameWithoutExtension(FullFileName)).Length <> 0)

    End Function

    ''' <summary>
    ''' Check For an existing process
    ''' </summary>
    ''' <param name="ExecutablePath"></param>
    ''' <returns>bool</returns>
    ''' <remarks></remarks>
    Public Shared Function CheckPrevInstance(ByVal ExecutablePath As String) As Boolean

        Dim Process As Process = Process.GetCurrentProcess()

        Dim Processes As Process() = Process.GetProcessesByName(Process.ProcessName)

        For Each _Process As Process In Processes

            If Not _Process.Id = Process.Id Then

                If (ExecutablePath = _Process.MainModule.FileName) Then

                    Return True

                End If

            End If

        Next

        Return False

    End Function

    ' Holds the Process that owns the handle returned by GetPrevInstanceHandle, so that the
    ' handle stays open.
    Private Shared _PrevInstance As Process

    ''' <summary>
    ''' GetPrevInstanceHandle
    ''' </summary>
    ''' <param name="ExecutablePath">Executable path</param>
    ''' <returns>Return the PrevInstanceHandle</returns>
    ''' <remarks></remarks>
    Public Shared Function GetPrevInstanceHandle(ByVal ExecutablePath As String) As IntPtr

        Dim Process As Process = Process.GetCurrentProcess()

        Dim Processes As Process() = Process.GetProcessesByName(Process.ProcessName)

        For Each _Process As Process In Processes

            If Not _Process.Id = Process.Id Then

                If (ExecutablePath = _Process.MainModule.FileName) Then

                    _PrevInstance = _Process

                    Return _Process.Handle

                End If

            End If

        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' In alcuni casi dovo l'esecuzione di un comando occore passare dei parametri custom.
    ''' anche se - è una pratica assolutamente errata
    ''' vedi per esempio eseguire dei comandi paralleli di eliminazione file quando non sa' che stato del processo.
    ''' </summary>
    ''' <param name="Cmd">comando</param>
    ''' <param name="ErrMsg">messaggio di errore</param>
    ''' <param name="AppWinStyle">AppWinStyle</param>
    ''' <param name="Timeout">Tomeout default = 600000</param>
    ''' <param name="Wait">attesa</param>
    ''' <param name="CmdParams">Parametri del comando</param>
    ''' <returns>Return</returns>
    ''' <remarks></remarks>
    Public Shared Function ExecExtCmd(ByVal Cmd As String,
                                      Optional ByVal ErrMsg As String = Nothing,
                                      Optional ByVal AppWinStyle As AppWinStyle = AppWinStyle.NormalNoFocus,
                                      Optional ByVal Timeout As Integer = 600000,
                                      Optional ByVal Wait As Boolean = True,
                                      Optional ByVal CmdParams As String = Nothing) As Boolean

        If String.IsNullOrEmpty(Cmd) Then

            Return True

        End If

        Dim myErr As Exception

        If File.Exists(Cmd) = True Then

            Dim CurrentDirectory As String = Directory.GetCurrentDirectory()

            Try

                Directory.SetCurrentDirectory(Path.GetDirectoryName(Cmd))

                Log.WriteLog(Log.LevelType.Info, Log.LoggerType.Program, String.Format("Esecuzione comando: '{0}' Wait: {1} Timeout: {2}.", Cmd, Wait, Timeout), Nothing, Nothing)

                If Shell(String.Format("{0}{1}", Cmd, If(String.IsNullOrEmpty(CmdParams), String.Empty, String.Format(" {0}", CmdParams))), AppWinStyle, Wait, Timeout) <> 0 AndAlso Wait Then Throw New TimeoutException(String.Format("Timeout di {0} ms scaduto", Timeout))

                Return True

            Catch ex As Exception

                myErr = ex

                If String.IsNullOrEmpty(ErrMsg) Then ErrMsg = String.Format("Errore: '{0}' durante l'esecuzione del comando '{1}'", ex.Message, Cmd)

            Finally

                Directory.SetCurrentDirectory(CurrentDirectory)

            End Try

            Log.WriteLog(Log.LevelType.Fatal, Log.LoggerType.Program, ErrMsg, Nothing, Nothing)

            Log.WriteLog(Log.LevelType.Fatal, Log.LoggerType.Errors, Nothing, myErr, Nothing)

            Return False

        Else

            Log.WriteLog(Log.LevelType.Warning, Log.LoggerType.Program, String.Format("Comando '{0}' non trovato.", Cmd), Nothing, Nothing)

        End If

        Return False

    End Function

    ''' <summary>
    ''' Restituisce lo stato di un servzio
    ''' </summary>
    ''' <param name="strServiceName">Nome del servizio</param>
    ''' <returns>ServiceControllerStatus</returns>
    ''' <remarks></remarks>
    Public Shared Function GetServiceStatus(ByVal strServiceName As String) As ServiceControllerStatus

        ' Initialize service

        Using objServiceController As ServiceController = New ServiceController(strServiceName)

            Return objServiceController.Status

        End Using

    End Function

    ''' <summary>
    ''' Metodo che permette l'avvio di un servizio.
    ''' </summary>
    ''' <param name="strServiceName">Nome del servizio</param>
    ''' <remarks></remarks>
    Public Shared Sub StartService(ByVal strServiceName As String)

        Using objServiceController As ServiceController = New ServiceController(strServiceName)

            ' Start service

            objServiceController.Start()

        End Using

    End Sub

    ''' <summary>
    ''' Verifica l'esistenza di un servizio
    ''' </summary>
    ''' <param name="strServiceName">Nome del Servizio</param>
    ''' <returns>booleana</returns>
    ''' <remarks></remarks>
    Public Shared Function ServiceExist(ByVal strServiceName As String) As Boolean

        Dim ret = False

        Dim objServiceController As ServiceController() = ServiceController.GetServices()

        For Each Obj In objServiceController

            If Obj.ServiceName.Equals(strServiceName) Then

                ret = True

                Exit For

            End If

        Next

        Return ret

    End Function

    ''' <summary>
    ''' funzione in grado di restituire il numero seriale di VolumeSerialNumber di un Hard Disk.
    ''' </summary>
    ''' <param name="DeviceID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetVolumeSerialNumber(ByVal DeviceID As Char) As String

        Dim ret As String = String.Empty

        If String.IsNullOrEmpty(DeviceID) Then Return ret

        'Query

        Dim query As String

        query = String.Format("SELECT * FROM Win32_LogicalDisk WHERE DeviceID = ""{0}:""", DeviceID)

        'Eseguo la query

        Using Disk As New System.Management.ManagementObjectSearcher(query)

            For Each diskname As System.Management.ManagementObject In Disk.Get()

                'Ritorno il numero seriale

                ret = Convert.ToString(diskname.GetPropertyValue("VolumeSerialNumber"))

                Exit For

            Next diskname

        End Using

        Return ret

    End Function

    ''' <summary>
    ''' Metodo Condiviso in grado di eseguire il parsing dei parametri passati tramite riga di comando.
    ''' </summary>
    ''' <param name="Args">Arguments</param>
    ''' <returns>StringDictionary</returns>
    ''' <remarks></remarks>
    Public Shared Function GetCommandLineParameters(ByVal Args As System.Collections.ObjectModel.ReadOnlyCollection(Of String)) As System.Collections.Specialized.StringDictionary

        ' Aggiungo i parametri nel Dictionary

        Dim ret As New System.Collections.Specialized.StringDictionary

        If Args Is Nothing OrElse Args.Count = 0 Then Return ret

        For Each arg As String In Args

            If arg.Equals(String.Empty) Then Continue For

            'Divido i parametri usando “:” come separatore

            Dim argsplitted() As String = arg.Split(New Char() {":"c}, 2)

            If argsplitted(0).StartsWith("/") Then argsplitted(0) = argsplitted(0).Remove(0, 1)

            If argsplitted IsNot Nothing Then

                If argsplitted.Length.Equals(2) Then

                    ' Il confronto che uso è Upper

                    'Aggiungo al dictionary prendendo solo la la prima occorrenza del parametro di “:”

                    ret(argsplitted(0).ToUpper.Trim) = argsplitted(1)

                    Log.WriteLog(Log.LevelType.Info, Log.LoggerType.Program, String.Format("Parametro riga comando '{0}' Valore '{1}'", argsplitted(0).ToUpper.Trim, argsplitted(1)), Nothing, Nothing)

                ElseIf argsplitted.Length.Equals(1) Then

                    ' Il confronto che uso è Upper

                    ret(argsplitted(0).ToUpper.Trim) = True.ToString

                    Log.WriteLog(Log.LevelType.Info, Log.LoggerType.Program, String.Format("Parametro riga comando '{0}'", argsplitted(0).ToUpper.Trim), Nothing, Nothing)

                End If

            End If

        Next

        Return ret

    End Function

    Public Shared Sub killprocess(ByVal ProcessName As String)

        Dim myproc As Process()

        myproc = System.Diagnostics.Process.GetProcesses()

        Dim i As Int32

        For i = 0 To myproc.GetUpperBound(0)

            If myproc(i).ProcessName = ProcessName Then

                myproc(i).Kill()

            End If

        Next i

    End Sub

End Class
