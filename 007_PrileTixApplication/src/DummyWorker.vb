' A command worker whose Work body is an empty Try that only rethrows, so running it finishes at
' once and leaves the event arguments untouched. The constructor passes the factory and config
' file to the base class.
Imports System.IO
Public Class DummyWorker
  Inherits Contracts.CommandWorkerBase

  Dim _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(DummyWorker))
  Dim _objFactory As ObjectFactory.Contracts.IObjectFactory = Nothing
  Dim _coreFacade As PrileTix.Contracts.ICore = Nothing
  Dim _fileInfo As FileInfo = Nothing

  Public Sub New(factory As ObjectFactory.Contracts.IObjectFactory, configFile As FileInfo)
    MyBase.New(factory, configFile)
  End Sub

  Public Overrides Sub Work(sender As Object, e As System.ComponentModel.DoWorkEventArgs)

    Try

    Catch ex As Exception
      Throw
    End Try

  End Sub

End Class
