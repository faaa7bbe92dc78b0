Imports System.IO
Imports System.Text
Imports log4net
Imports log4net.Config
Imports log4net.Core
Imports Log4Net.DelegateAppender
Imports Xunit

Public Class DelegateAppenderTests

    ' Configures log4net as the program does: a settings file with a log4net section whose
    ' delegate appender is named like the program's logger and attached to the root.
    Private Shared Function ConfigureFor(loggerName As String) As ILog
        Dim config = <settings>
                         <log4net>
                             <appender name=<%= loggerName %> type="Log4Net.DelegateAppender.Appender, Log4NetDelegateAppender"/>
                             <root>
                                 <level value="INFO"/>
                                 <appender-ref ref=<%= loggerName %>/>
                             </root>
                         </log4net>
                     </settings>
        XmlConfigurator.Configure(New MemoryStream(Encoding.UTF8.GetBytes(config.ToString())))
        Return LogManager.GetLogger(loggerName)
    End Function

    <Fact>
    Public Sub LoggedEventReachesTheRegisteredHandler()
        Dim logger As ILog = ConfigureFor("PrileTix.Tests.Program")
        Dim received As New List(Of LoggingEvent)
        Appender.Register(logger, Sub(e) received.Add(e))

        logger.Debug("below the level")
        logger.Warn("disk almost full")

        Dim logged As LoggingEvent = Assert.Single(received)
        Assert.Equal(Level.Warn, logged.Level)
        Assert.Equal("disk almost full", logged.RenderedMessage)
    End Sub

    <Fact>
    Public Sub RegisterWithoutAnAppenderNamedLikeTheLoggerFails()
        ConfigureFor("PrileTix.Tests.Program")
        Dim other As ILog = LogManager.GetLogger("PrileTix.Tests.Other")

        Assert.Throws(Of ArgumentException)(Sub() Appender.Register(other, Sub(e) Return))
    End Sub

End Class
