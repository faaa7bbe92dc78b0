' Wraps a log4net logger so that single-message log calls carry a number prefix, and passes every
' other call straight to the inner logger. A constructor picks the inner logger, by type or by
' name, and fixes the number and an optional format for it. After construction nothing changes, so
' one instance writes the same prefix for its whole lifetime. Only the one-argument Debug, Info,
' Warn, Error and Fatal calls go through FormatMessage. The exception overloads, the *Format
' overloads and the properties are forwarded as they are, so their output has no prefix.
Option Strict On
Option Explicit On


Public Class ClientServiceLogger
    Implements log4net.ILog
    ''' <summary>
    ''' Inner logger set by every constructor; each member of the class delegates to it.
    ''' </summary>
    Private _logger As log4net.ILog
    ''' <summary>
    ''' Value written at the start of each prefixed message; it is fixed at construction.
    ''' </summary>
    Private _Number As Integer
    ''' <summary>
    ''' Format applied to _Number in FormatMessage; it stays empty when a constructor without a
    ''' numberFormat argument is used.
    ''' </summary>
    Private _NumberFormat As String = String.Empty

    ''' <summary>
    ''' Gets the inner logger from log4net.LogManager by type and leaves _NumberFormat at its
    ''' default.
    ''' </summary>
    Public Sub New(ByVal loggerType As System.Type, ByVal number As Integer)
        _logger = log4net.LogManager.GetLogger(loggerType)
        _Number = number
    End Sub
    ''' <summary>
    ''' Same as the type-based constructor, but also stores the format used when writing the number.
    ''' </summary>
    Public Sub New(ByVal loggerType As System.Type, ByVal number As Integer, ByVal numberFormat As String)
        _logger = log4net.LogManager.GetLogger(loggerType)
        _Number = number
        _NumberFormat = numberFormat
    End Sub

    ''' <summary>
    ''' Gets the inner logger by name rather than by type; the format keeps its default.
    ''' </summary>
    Public Sub New(ByVal loggerName As String, ByVal number As Integer)
        _logger = log4net.LogManager.GetLogger(loggerName)
        _Number = number
    End Sub
    ''' <summary>
    ''' Name-based constructor that also stores the number format.
    ''' </summary>
    Public Sub New(ByVal loggerName As String, ByVal number As Integer, ByVal numberFormat As String)
        _logger = log4net.LogManager.GetLogger(loggerName)
        _Number = number
        _NumberFormat = numberFormat
    End Sub

    ''' <summary>
    ''' Builds the prefixed text by formatting _Number with _NumberFormat, then adding ": " and the
    ''' message's ToString. For example, number 7 with format "000" and message "started" gives
    ''' "007: started". A Nothing message adds no text, giving "007: ", so it never throws on a null
    ''' message.
    ''' </summary>
    Private Function FormatMessage(ByVal message As Object) As String
        Dim text As String = String.Empty
        If message IsNot Nothing Then text = message.ToString()
        Return Format(_Number, _NumberFormat) & ": " & text
    End Function

    ''' <summary>
    ''' Goes through FormatMessage, so the inner logger receives a string rather than the original
    ''' object.
    ''' </summary>
    Public Sub Debug(ByVal message As Object) Implements log4net.ILog.Debug
        _logger.Debug(Me.FormatMessage(message))
    End Sub

    ''' <summary>
    ''' Passes the original message object and exception unchanged, so entries logged with an
    ''' exception have no number prefix.
    ''' </summary>
    Public Sub Debug(ByVal message As Object, ByVal exception As System.Exception) Implements log4net.ILog.Debug
        _logger.Debug(message, exception)
    End Sub

    ''' <summary>
    ''' The format string and its arguments go straight to the inner logger; no prefix is added to
    ''' any DebugFormat overload.
    ''' </summary>
    Public Sub DebugFormat(ByVal format As String, ByVal arg0 As Object) Implements log4net.ILog.DebugFormat
        _logger.DebugFormat(format, arg0)
    End Sub

    Public Sub DebugFormat(ByVal format As String, ByVal arg0 As Object, ByVal arg1 As Object) Implements log4net.ILog.DebugFormat
        _logger.DebugFormat(format, arg0, arg1)
    End Sub

    Public Sub DebugFormat(ByVal format As String, ByVal arg0 As Object, ByVal arg1 As Object, ByVal arg2 As Object) Implements log4net.ILog.DebugFormat
        _logger.DebugFormat(format, arg0, arg1, arg2)
    End Sub

    ''' <summary>
    ''' Passes the args array on as one array, so the inner logger receives the same arguments.
    ''' </summary>
    Public Sub DebugFormat(ByVal format As String, ByVal ParamArray args() As Object) Implements log4net.ILog.DebugFormat
        _logger.DebugFormat(format, args)
    End Sub

    ''' <summary>
    ''' The provider controls culture-specific formatting of args inside the inner logger.
    ''' </summary>
    Public Sub DebugFormat(ByVal provider As System.IFormatProvider, ByVal format As String, ByVal ParamArray args() As Object) Implements log4net.ILog.DebugFormat
        _logger.DebugFormat(provider, format, args)
    End Sub

    ''' <summary>
    ''' Prefixed through FormatMessage, the same as Debug.
    ''' </summary>
    Public Sub Info(ByVal message As Object) Implements log4net.ILog.Info
        _logger.Info(Me.FormatMessage(message))
    End Sub

    ''' <summary>
    ''' Not prefixed, the same as the other exception overloads.
    ''' </summary>
    Public Sub Info(ByVal message As Object, ByVal exception As System.Exception) Implements log4net.ILog.Info
        _logger.Info(message, exception)
    End Sub

    ''' <summary>
    ''' Unprefixed pass-through; the same holds for each InfoFormat overload below.
    ''' </summary>
    Public Sub InfoFormat(ByVal format As String, ByVal arg0 As Object) Implements log4net.ILog.InfoFormat
        _logger.InfoFormat(format, arg0)
    End Sub

    Public Sub InfoFormat(ByVal format As String, ByVal arg0 As Object, ByVal arg1 As Object) Implements log4net.ILog.InfoFormat
        _logger.InfoFormat(format, arg0, arg1)
    End Sub

    Public Sub InfoFormat(ByVal format As String, ByVal arg0 As Object, ByVal arg1 As Object, ByVal arg2 As Object) Implements log4net.ILog.InfoFormat
        _logger.InfoFormat(format, arg0, arg1, arg2)
    End Sub

    Public Sub InfoFormat(ByVal format As String, ByVal ParamArray args() As Object) Implements log4net.ILog.InfoFormat
        _logger.InfoFormat(format, args)
    End Sub

    Public Sub InfoFormat(ByVal provider As System.IFormatProvider, ByVal format As String, ByVal ParamArray args() As Object) Implements log4net.ILog.InfoFormat
        _logger.InfoFormat(provider, format, args)
    End Sub

    ''' <summary>
    ''' Prefixed through FormatMessage.
    ''' </summary>
    Public Sub Warn(ByVal message As Object) Implements log4net.ILog.Warn
        _logger.Warn(Me.FormatMessage(message))
    End Sub

    ''' <summary>
    ''' Forwards the raw message with the exception, without the prefix.
    ''' </summary>
    Public Sub Warn(ByVal message As Object, ByVal exception As System.Exception) Implements log4net.ILog.Warn
        _logger.Warn(message, exception)
    End Sub

    ''' <summary>
    ''' Each WarnFormat overload forwards its arguments unchanged, without the prefix.
    ''' </summary>
    Public Sub WarnFormat(ByVal format As String, ByVal arg0 As Object) Implements log4net.ILog.WarnFormat
        _logger.WarnFormat(format, arg0)
    End Sub

    Public Sub WarnFormat(ByVal format As String, ByVal arg0 As Object, ByVal arg1 As Object) Implements log4net.ILog.WarnFormat
        _logger.WarnFormat(format, arg0, arg1)
    End Sub

    Public Sub WarnFormat(ByVal format As String, ByVal arg0 As Object, ByVal arg1 As Object, ByVal arg2 As Object) Implements log4net.ILog.WarnFormat
        _logger.WarnFormat(format, arg0, arg1, arg2)
    End Sub

    Public Sub WarnFormat(ByVal format As String, ByVal ParamArray args() As Object) Implements log4net.ILog.WarnFormat
        _logger.WarnFormat(format, args)
    End Sub

    Public Sub WarnFormat(ByVal provider As System.IFormatProvider, ByVal format As String, ByVal ParamArray args() As Object) Implements log4net.ILog.WarnFormat
        _logger.WarnFormat(provider, format, args)
    End Sub

    ''' <summary>
    ''' Brackets let the keyword Error be used as a method name; the message is prefixed.
    ''' </summary>
    Public Sub [Error](ByVal message As Object) Implements log4net.ILog.Error
        _logger.Error(Me.FormatMessage(message))
    End Sub

    ''' <summary>
    ''' Exception overload, forwarded without the prefix.
    ''' </summary>
    Public Sub [Error](ByVal message As Object, ByVal exception As System.Exception) Implements log4net.ILog.Error
        _logger.Error(message, exception)
    End Sub

    ''' <summary>
    ''' ErrorFormat overloads pass through unchanged and carry no prefix.
    ''' </summary>
    Public Sub ErrorFormat(ByVal format As String, ByVal arg0 As Object) Implements log4net.ILog.ErrorFormat
        _logger.ErrorFormat(format, arg0)
    End Sub

    Public Sub ErrorFormat(ByVal format As String, ByVal arg0 As Object, ByVal arg1 As Object) Implements log4net.ILog.ErrorFormat
        _logger.ErrorFormat(format, arg0, arg1)
    End Sub

    Public Sub ErrorFormat(ByVal format As String, ByVal arg0 As Object, ByVal arg1 As Object, ByVal arg2 As Object) Implements log4net.ILog.ErrorFormat
        _logger.ErrorFormat(format, arg0, arg1, arg2)
    End Sub

    Public Sub ErrorFormat(ByVal format As String, ByVal ParamArray args() As Object) Implements log4net.ILog.ErrorFormat
        _logger.ErrorFormat(format, args)
    End Sub

    Public Sub ErrorFormat(ByVal provider As System.IFormatProvider, ByVal format As String, ByVal ParamArray args() As Object) Implements log4net.ILog.ErrorFormat
        _logger.ErrorFormat(provider, format, args)
    End Sub

    ''' <summary>
    ''' Prefixed through FormatMessage.
    ''' </summary>
    Public Sub Fatal(ByVal message As Object) Implements log4net.ILog.Fatal
        _logger.Fatal(Me.FormatMessage(message))
    End Sub

    ''' <summary>
    ''' Raw message and exception are forwarded without the prefix.
    ''' </summary>
    Public Sub Fatal(ByVal message As Object, ByVal exception As System.Exception) Implements log4net.ILog.Fatal
        _logger.Fatal(message, exception)
    End Sub

    ''' <summary>
    ''' FatalFormat overloads forward everything unchanged, without the prefix.
    ''' </summary>
    Public Sub FatalFormat(ByVal format As String, ByVal arg0 As Object) Implements log4net.ILog.FatalFormat
        _logger.FatalFormat(format, arg0)
    End Sub

    Public Sub FatalFormat(ByVal format As String, ByVal arg0 As Object, ByVal arg1 As Object) Implements log4net.ILog.FatalFormat
        _logger.FatalFormat(format, arg0, arg1)
    End Sub

    Public Sub FatalFormat(ByVal format As String, ByVal arg0 As Object, ByVal arg1 As Object, ByVal arg2 As Object) Implements log4net.ILog.FatalFormat
        _logger.FatalFormat(format, arg0, arg1, arg2)
    End Sub

    Public Sub FatalFormat(ByVal format As String, ByVal ParamArray args() As Object) Implements log4net.ILog.FatalFormat
        _logger.FatalFormat(format, args)
    End Sub

    Public Sub FatalFormat(ByVal provider As System.IFormatProvider, ByVal format As String, ByVal ParamArray args() As Object) Implements log4net.ILog.FatalFormat
        _logger.FatalFormat(provider, format, args)
    End Sub

    ''' <summary>
    ''' Returns the inner logger's core ILogger; anything written through it bypasses this class and
    ''' gets no prefix.
    ''' </summary>
    Public ReadOnly Property Logger() As log4net.Core.ILogger Implements log4net.Core.ILoggerWrapper.Logger
        Get
            Return _logger.Logger
        End Get
    End Property

    ''' <summary>
    ''' Level checks are answered by the inner logger, so they follow its configuration, not any
    ''' setting in this class.
    ''' </summary>
    Public ReadOnly Property IsDebugEnabled() As Boolean Implements log4net.ILog.IsDebugEnabled
        Get
            Return _logger.IsDebugEnabled
        End Get
    End Property

    Public ReadOnly Property IsErrorEnabled() As Boolean Implements log4net.ILog.IsErrorEnabled
        Get
            Return _logger.IsErrorEnabled
        End Get
    End Property

    Public ReadOnly Property IsFatalEnabled() As Boolean Implements log4net.ILog.IsFatalEnabled
        Get
            Return _logger.IsFatalEnabled
        End Get
    End Property

    Public ReadOnly Property IsInfoEnabled() As Boolean Implements log4net.ILog.IsInfoEnabled
        Get
            Return _logger.IsInfoEnabled
        End Get
    End Property

    Public ReadOnly Property IsWarnEnabled() As Boolean Implements log4net.ILog.IsWarnEnabled
        Get
            Return _logger.IsWarnEnabled
        End Get
    End Property
End Class
