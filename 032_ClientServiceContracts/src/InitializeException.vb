' Wraps a worker's failure to initialize in an exception whose message starts with the worker's
' Name, optionally keeping the underlying cause.
Option Explicit On

Public Class InitializeException : Inherits Exception

  Public Sub New(ByVal Worker As IServiceWorker, ByVal Message As System.String)
    MyBase.New(String.Concat(Worker.Name, " Did not initialize! : ", Message))

  End Sub

  Public Sub New(ByVal Worker As IServiceWorker, ByVal Message As String, ByVal InnerException As Exception)
    MyBase.New(String.Concat(Worker.Name, " Did not initialize! : ", Message), InnerException)
  End Sub

End Class
