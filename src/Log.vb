''' <summary>
''' Wraps log4net behind three static write methods that share one pattern. The LoggerType picks one
''' of three named loggers, an optional NDC text is pushed for the duration of the call and popped
''' at the end, and the message is written at the requested level only if that level is enabled.
''' WriteLog writes plain text or an exception, WriteObjLog appends a JSON serialization of an
''' object, and WriteSPLog formats name/value pairs. Further helpers expose the NDC stack and the
''' per-thread and global context properties.
''' </summary>
Public Class Log

    ''' <summary>
    ''' Logger names that the log4net configuration must define for the Program, Errors and Query
    ''' loggers.
    ''' </summary>
    Private Const LoggerProgram As String = "Programma"
    Private Const LoggerErrors As String = "Errori"
    Private Const LoggerQuery As String = "Query"

    Public Enum LevelType
        Debug
        Info
        Warning
        Errore
        Fatal
    End Enum

    Public Enum LogType
        [Error]
        Info
    End Enum

    Public Enum LoggerType
        Program
        Query
        Errors
    End Enum

    ''' <summary>
    ''' Example: LogText 'Order' and an object with Id = 5 give Order: {"Id":5}; a null Item
    ''' serializes as null.
    ''' </summary>
    Public Shared Sub WriteObjLog(Of T)(LevelType As LevelType,
                                        LoggerType As LoggerType,
                                        LogText As String,
                                        Item As T,
                                        Optional NDCMessage As String = Nothing)

        Dim Logger As log4net.ILog
        Select Case LoggerType
            Case LoggerType.Program : Logger = log4net.LogManager.GetLogger(LoggerProgram)
            Case LoggerType.Query : Logger = log4net.LogManager.GetLogger(LoggerQuery)
            Case LoggerType.Errors : Logger = log4net.LogManager.GetLogger(LoggerErrors)
            ' Reached only for values outside the enum, and falls back to the logger named by an
            ' empty string.
            Case Else : Logger = log4net.LogManager.GetLogger(String.Empty)
        End Select
        ' Serialization runs before the level check, so its cost is paid even when nothing is
        ' written.
        Dim TextMessage As String = Newtonsoft.Json.JsonConvert.SerializeObject(Item)
        ' The NDC entry brackets only this message; the matching Pop at the end runs under the
        ' same condition.
        If Not String.IsNullOrEmpty(NDCMessage) Then NDCPush(NDCMessage.Trim)
        If Not String.IsNullOrEmpty(LogText) Then TextMessage = LogText & ": " & TextMessage

        Select Case LevelType
            Case LevelType.Debug : If Logger.IsDebugEnabled Then Logger.Debug(TextMessage)
            Case LevelType.Info : If Logger.IsInfoEnabled Then Logger.Info(TextMessage)
            Case LevelType.Warning : If Logger.IsWarnEnabled Then Logger.Warn(TextMessage)
            Case LevelType.Errore : If Logger.IsErrorEnabled Then Logger.Error(TextMessage)
            Case LevelType.Fatal : If Logger.IsFatalEnabled Then Logger.Fatal(TextMessage)
        End Select

        If Not String.IsNullOrEmpty(NDCMessage) Then NDCPop()
    End Sub

    Public Shared Sub WriteSPLog(LevelType As LevelType,
                                 LoggerType As LoggerType,
                                 LogText As String,
                                 ParametersName() As String,
                                 ParametersValue() As Object,
                                 Optional NDCMessage As String = Nothing)
        ' Nothing is logged when either array is missing or empty.
        If ParametersName Is Nothing OrElse ParametersName.Length.Equals(0) Then Exit Sub
        If ParametersValue Is Nothing OrElse ParametersValue.Length.Equals(0) Then Exit Sub

        Dim Logger As log4net.ILog
        Select Case LoggerType
            Case LoggerType.Program : Logger = log4net.LogManager.GetLogger(LoggerProgram)
            Case LoggerType.Query : Logger = log4net.LogManager.GetLogger(LoggerQuery)
            Case LoggerType.Errors : Logger = log4net.LogManager.GetLogger(LoggerErrors)
            Case Else : Logger = log4net.LogManager.GetLogger(String.Empty)
        End Select
        If Not String.IsNullOrEmpty(NDCMessage) Then NDCPush(NDCMessage.Trim)

        Dim TextMessage As String = Nothing
        ' Indices follow ParametersName, so ParametersValue needs at least as many elements, and
        ' pairs whose value is Nothing are left out. For example, names {'@Id','@Nome'} with
        ' values {5, Nothing} give @Id='5'; when both values are present, the pairs are joined by
        ' ' - '.
        For Indice As Integer = 0 To ParametersName.GetUpperBound(0)
            If Not ParametersValue(Indice) Is Nothing Then
                TextMessage &= String.Format("{0}{1}='{2}'", If(String.IsNullOrEmpty(TextMessage), String.Empty, " - "),
                                             ParametersName(Indice),
                                            ParametersValue(Indice))
            End If
        Next
        ' If every value was Nothing, TextMessage is still Nothing and only 'LogText: ' remains.
        If Not String.IsNullOrEmpty(LogText) Then TextMessage = LogText & ": " & TextMessage

        Select Case LevelType
            Case LevelType.Debug : If Logger.IsDebugEnabled Then Logger.Debug(TextMessage)
            Case LevelType.Info : If Logger.IsInfoEnabled Then Logger.Info(TextMessage)
            Case LevelType.Warning : If Logger.IsWarnEnabled Then Logger.Warn(TextMessage)
            Case LevelType.Errore : If Logger.IsErrorEnabled Then Logger.Error(TextMessage)
            Case LevelType.Fatal : If Logger.IsFatalEnabled Then Logger.Fatal(TextMessage)
        End Select

        If Not String.IsNullOrEmpty(NDCMessage) Then NDCPop()
    End Sub

    Public Shared Sub WriteLog(LevelType As LevelType,
                               LoggerType As LoggerType,
                               Optional LogText As String = Nothing,
                               Optional Ex As Exception = Nothing,
                               Optional NDCMessage As String = Nothing)

        Dim Logger As log4net.ILog
        Select Case LoggerType
            Case LoggerType.Program : Logger = log4net.LogManager.GetLogger(LoggerProgram)
            Case LoggerType.Query : Logger = log4net.LogManager.GetLogger(LoggerQuery)
            Case LoggerType.Errors : Logger = log4net.LogManager.GetLogger(LoggerErrors)
            Case Else : Logger = log4net.LogManager.GetLogger(String.Empty)
        End Select
        If Not String.IsNullOrEmpty(NDCMessage) Then NDCPush(NDCMessage.Trim)

        ' When an exception is given, LogText is ignored and the event carries an empty message
        ' plus the exception.
        If Ex Is Nothing Then
            ' Null text becomes empty so that the logger always receives a string.
            If LogText Is Nothing Then LogText = String.Empty

            Select Case LevelType
                Case LevelType.Debug : If Logger.IsDebugEnabled Then Logger.Debug(LogText)
                Case LevelType.Info : If Logger.IsInfoEnabled Then Logger.Info(LogText)
                Case LevelType.Warning : If Logger.IsWarnEnabled Then Logger.Warn(LogText)
                Case LevelType.Errore : If Logger.IsErrorEnabled Then Logger.Error(LogText)
                Case LevelType.Fatal : If Logger.IsFatalEnabled Then Logger.Fatal(LogText)
            End Select

        Else
            Select Case LevelType
                Case LevelType.Debug : If Logger.IsDebugEnabled Then Logger.Debug(String.Empty, Ex)
                Case LevelType.Info : If Logger.IsInfoEnabled Then Logger.Info(String.Empty, Ex)
                Case LevelType.Warning : If Logger.IsWarnEnabled Then Logger.Warn(String.Empty, Ex)
                Case LevelType.Errore : If Logger.IsErrorEnabled Then Logger.Error(String.Empty, Ex)
                Case LevelType.Fatal : If Logger.IsFatalEnabled Then Logger.Fatal(String.Empty, Ex)
            End Select
        End If

        If Not String.IsNullOrEmpty(NDCMessage) Then NDCPop()
    End Sub

    ''' <summary>
    ''' Entries stack per thread, and every Push needs a matching NDCPop.
    ''' </summary>
    Public Shared Sub NDCPush(NDCText As String)
        log4net.NDC.Push(NDCText.Trim)
    End Sub

    Public Shared Sub NDCPop()
        log4net.NDC.Pop()
    End Sub

    ''' <summary>
    ''' GlobalContext properties are visible to every thread, whereas MDCSet sets a property for the
    ''' calling thread only.
    ''' </summary>
    Public Shared Sub MDCSetGlobal(Key As String, Value As String)
        log4net.GlobalContext.Properties(Key) = Value
    End Sub

    Public Shared Sub MDCRemoveGlobal(Key As String)
        log4net.GlobalContext.Properties.Remove(Key)
    End Sub

    Public Shared Sub MDCSet(Key As String, Value As String)
        log4net.MDC.Set(Key, Value)
    End Sub

    Public Shared Sub MDCRemove(Key As String)
        log4net.MDC.Remove(Key)
    End Sub

End Class
