' A log4net appender that hands each logging event to a caller-supplied delegate rather than
' writing output itself. Register looks through the logger's repository for the appender named
' like the logger and attaches the handler there.
Imports System
Imports log4net
Imports log4net.Appender
Imports log4net.Core

Public Delegate Sub LoggingEventHandler(logEvent As LoggingEvent)

Public Class Appender
    Inherits AppenderSkeleton

    Private loggingEventHandlerValue As LoggingEventHandler
    Public Property LogEventHandler() As LoggingEventHandler
        Get
            Return loggingEventHandlerValue
        End Get
        Set
            loggingEventHandlerValue = Value
        End Set
    End Property

    Private Sub DeafultLoggingEventHandler(logEvent As LoggingEvent)

    End Sub

    Public Sub DelegateAppender()
        LogEventHandler = AddressOf DeafultLoggingEventHandler
    End Sub

    Protected Overrides Sub Append(loggingEvent As LoggingEvent)
        ' With no handler set, events are dropped.
        If loggingEventHandlerValue IsNot Nothing Then
            loggingEventHandlerValue(loggingEvent)
        End If
    End Sub

    Public Shared Sub Register(logger As ILog, eventHandler As LoggingEventHandler)
        Try
            For Each currentAppender As IAppender In DirectCast(logger, ILoggerWrapper).Logger.Repository.GetAppenders()
                ' Names must match exactly; a logger named "App.Main" needs an appender named
                ' "App.Main".
                If currentAppender.Name = DirectCast(logger, ILoggerWrapper).Logger.Name Then
                    ' The matching appender must be of this class, or the cast throws
                    ' InvalidCastException.
                    DirectCast(currentAppender, Appender).LogEventHandler = eventHandler
                    Exit Sub
                End If
            Next
            ' Reached only when no appender name matches, including when the repository has no
            ' appenders.
            Throw New ArgumentException("No appenders found with name: " + DirectCast(logger, ILoggerWrapper).Logger.Name + "")
        Catch ex As Exception
            Throw
        End Try
    End Sub
End Class
