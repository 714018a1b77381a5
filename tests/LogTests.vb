Imports Xunit
Imports log4net.Core

Public Class LogTests

    ''' <summary>
    ''' The appender is shared by every test in the class. Each test clears it first, so that only
    ''' its own events are popped.
    ''' </summary>
    Private Shared ReadOnly Memoria As New log4net.Appender.MemoryAppender

    Shared Sub New()
        ' Sends all logging to the memory appender; this runs once, before the class is first
        ' used.
        log4net.Config.BasicConfigurator.Configure(Memoria)
    End Sub

    <Fact>
    Public Sub WritesToEachLogger()
        Memoria.Clear()
        Dim Errore As New InvalidOperationException("Rotto")
        Log.WriteLog(Log.LevelType.Info, Log.LoggerType.Program, "Avvio")
        ' The text passed with an exception is expected to be dropped: the rendered message is
        ' empty, while the exception object stays on the event.
        Log.WriteLog(Log.LevelType.Errore, Log.LoggerType.Errors, "ignorato", Errore)
        Log.WriteObjLog(Log.LevelType.Debug, Log.LoggerType.Query, "Oggetto", New With {.Id = 5})
        ' Only the non-null value is rendered, so @Nome with Nothing is left out of the message.
        Log.WriteSPLog(Log.LevelType.Warning, Log.LoggerType.Query, "Exec", {"@Id", "@Nome"}, {5, Nothing})
        ' This call has no parameter names, and it yields no event: only four events are asserted.
        Log.WriteSPLog(Log.LevelType.Fatal, Log.LoggerType.Query, "Vuoto", {}, {1})
        Dim Eventi As LoggingEvent() = Memoria.PopAllEvents()
        Assert.Equal({"Programma", "Errori", "Query", "Query"}, Eventi.Select(Function(E) E.LoggerName))
        Assert.Equal({Level.Info, Level.Error, Level.Debug, Level.Warn}, Eventi.Select(Function(E) E.Level))
        Assert.Equal({"Avvio", "", "Oggetto: {""Id"":5}", "Exec: @Id='5'"}, Eventi.Select(Function(E) E.RenderedMessage))
        Assert.Same(Errore, Eventi(1).ExceptionObject)
    End Sub

    <Fact>
    Public Sub CarriesContexts()
        Memoria.Clear()
        Log.MDCSet("Utente", "mario")
        Log.MDCSetGlobal("Ditta", "01")
        ' The NDC text arrives trimmed. The per-thread MDC value and the global one both appear as
        ' event properties.
        Log.WriteLog(Log.LevelType.Info, Log.LoggerType.Program, "Con contesto", NDCMessage:=" ordine 7 ")
        Log.MDCRemove("Utente")
        Log.MDCRemoveGlobal("Ditta")
        Log.WriteLog(Log.LevelType.Info, Log.LoggerType.Program, "Senza")
        Dim Eventi As LoggingEvent() = Memoria.PopAllEvents()
        For Each Nome In {"NDC", "Utente", "Ditta"}
            ' After the removals, and with no NDC given, none of the three properties remains on
            ' the second event.
            Assert.Null(Eventi(1).LookupProperty(Nome))
        Next
        Assert.Equal("ordine 7", Eventi(0).LookupProperty("NDC"))
        Assert.Equal("mario", Eventi(0).LookupProperty("Utente"))
        Assert.Equal("01", Eventi(0).LookupProperty("Ditta"))
    End Sub

End Class
