Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.ComponentModel
Imports System.Runtime.InteropServices

''' <summary>
''' Server der Anfragen entgegen nimmt und verarbeitet
''' </summary>
''' <remarks></remarks>
<ComClass(Server.ClassId, Server.InterfaceId, Server.EventsId)> _
Public Class Server
    Implements IDisposable
    Implements Contracts.IServer
    Public Const ClassId As String = "7BA17A4D-59FE-41D9-B20B-087540EFC473"
    Public Const InterfaceId As String = "D6CF8D6B-FDB1-4D27-9192-AF422B934512"
    Public Const EventsId As String = "6390E5AD-F4F9-48C2-8329-8CB0B4FA8B4A"

#Region "Events"
    ''' <summary>
    ''' Tritt ein wenn eine Anfrage Empfangen wurde
    ''' </summary>
    ''' <param name="Type">1 = Activate; 2 = Reset</param>
    ''' <param name="Data">Die übertragenen Daten</param>
    ''' <remarks></remarks>
    Public Event RecievedMessage(ByVal Type As Integer, ByRef Data As String) Implements Contracts.IServer.RecievedMessage
    ''' <summary>
    ''' Tritt ein wenn das empfangen von Anfragen beendet wurde weil ein Fehler aufgetreten ist
    ''' </summary>
    ''' <remarks></remarks>
    Public Event CanceledByError(ByVal ex As System.Exception) Implements Contracts.IServer.CanceledByError
#End Region

#Region "Ctor&Dtor"
    ''' <summary>
    ''' Erzeuge eine neue Instanz eines Server-Objektes
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()
    End Sub
#End Region

#Region "Members"
    ''' <summary>
    ''' Der verwendene Port
    ''' </summary>
    ''' <remarks></remarks>
    Private _EndPoint As IPEndPoint = Nothing
    ''' <summary>
    ''' Der Lauscher
    ''' </summary>
    ''' <remarks></remarks>
    Private _Listener As TcpListener = Nothing
    ''' <summary>
    ''' Verweis auf den Client der mich kontaktiert hat
    ''' </summary>
    ''' <remarks></remarks>
    Private _Client As TcpClient = Nothing
    ''' <summary>
    ''' Der Stream des Clients
    ''' </summary>
    ''' <remarks></remarks>
    Private _Stream As NetworkStream = Nothing
#End Region

#Region "Client"
    ''' <summary>
    ''' Hintergrundarbeiter der das ganze asynchron macht
    ''' </summary>
    ''' <remarks></remarks>
    Private _Worker As BackgroundWorker
    ''' <summary>
    ''' Beginnt das Warten auf Anfragen
    ''' </summary>
    ''' <param name="Port">Der zu verwendene Port</param>
    ''' <remarks></remarks>
    <ComVisible(True)> _
    Public Sub Start(ByVal Port As Integer) Implements Contracts.IServer.Start
        Try
            Me._EndPoint = New IPEndPoint(IPAddress.Any, Port)
            Me._Worker = New BackgroundWorker
            Me._Worker.WorkerSupportsCancellation = True
            Me._Worker.WorkerReportsProgress = False
            AddHandler Me._Worker.DoWork, AddressOf Me.Worker_DoWork
            AddHandler Me._Worker.RunWorkerCompleted, AddressOf Me.Worker_RunWorkerCompleted
            Me._Worker.RunWorkerAsync()
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Beendet das Warten auf Anfragen
    ''' </summary>
    ''' <remarks></remarks>
    <ComVisible(True)> _
    Public Sub Stopp() Implements Contracts.IServer.Stopp
        Me._Worker.CancelAsync()
        If Me._Listener IsNot Nothing Then Me._Listener.Stop()
    End Sub
    ''' <summary>
    ''' Lauscht unter Port auf eingehendne Anfragen
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Worker_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs)
        Try
            Me._Listener = New TcpListener(Me._EndPoint)
            Me._Listener.Start()

            While Not Me._Worker.CancellationPending
                Me._Client = Me._Listener.AcceptTcpClient()
                Me._Stream = Me._Client.GetStream
                Dim reader = New StreamReader(_Stream)
                Dim receivedLine = reader.ReadLine
                If receivedLine IsNot Nothing AndAlso receivedLine.Length > 0 Then
                    Dim separatorIndex = receivedLine.IndexOf("$$$$$$")
                    Dim payload As String = String.Empty
                    Dim type As Integer = 0
                    If separatorIndex > 0 Then
                        Integer.TryParse(receivedLine.Substring(0, separatorIndex), type)
                        payload = receivedLine.Substring(separatorIndex + 6)
                    Else
                        payload = receivedLine
                    End If

                    RaiseEvent RecievedMessage(type, payload)
                    If Not String.IsNullOrEmpty(payload) Then
                        Try
                            If Me._Stream.CanWrite Then
                                Me._Stream.Flush()
                                Try
                                    Using writer = New StreamWriter(_Stream)
                                        writer.WriteLine(payload)
                                        writer.Flush()
                                    End Using
                                Catch ex As Exception
                                    Throw New Exception("Die Antwort konnte nicht gesendet werden", ex)
                                End Try
                            Else
                                Throw New Exception("Der Server unterstüzt keine Antwortnachrichten")
                            End If
                        Catch ex As Exception
                            WriteLog("Senden nicht möglich: " & ex.Message)
                        End Try
                    End If
                End If

                Me._Client.Close()
            End While
        Catch ex As Exception When Me._Worker.CancellationPending
            e.Cancel = True
        Catch ex As Exception
            WriteLog("Fehler beim bearbeiten des Anfragens: " & ex.Message)
            Throw
        Finally
            If Me._Client IsNot Nothing Then Me._Client.Close()
            If Me._Listener IsNot Nothing Then Me._Listener.Stop()
        End Try
    End Sub
    Private Sub Worker_RunWorkerCompleted(ByVal sender As Object, ByVal e As EventArgs)
        Dim args = TryCast(e, RunWorkerCompletedEventArgs)
        If args IsNot Nothing AndAlso args.Error IsNot Nothing Then RaiseEvent CanceledByError(args.Error)
    End Sub
#End Region

    ''' <summary>
    ''' Sichert unmanaged Ressourcen die von diesem Objekt verwendet werden ab.
    ''' </summary>
    ''' <param name="disposing"></param>
    ''' <remarks></remarks>
    Private _disposed As Boolean
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me._disposed Then        ' Dispose-Methode mehrfach aufgerufen?
            If (disposing = True) Then
                If (Me._Listener IsNot Nothing) Then Me._Listener.Stop() : _Listener = Nothing
                If (Me._Client IsNot Nothing) Then Me._Client.Close() : _Client = Nothing
                If (Me._EndPoint IsNot Nothing) Then _EndPoint = Nothing
            End If
        End If

        _disposed = True
    End Sub
    ''' <summary>
    ''' Faßt alle unmanaged Ressourcen die von diesem Objekt verwendet werden zusammen.
    ''' </summary>
    ''' <remarks></remarks>
    <ComVisible(True)> _
    Public Overloads Sub Dispose() Implements IDisposable.Dispose, Contracts.IServer.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Private Overloads Sub WriteLog(ByVal item As String)
        WriteLog(item, String.Empty, 500)
    End Sub
    Private Overloads Sub WriteLog(ByVal item As String, ByVal data As String)
        WriteLog(item, data, 500)
    End Sub
    Private Overloads Sub WriteLog(ByVal item As String, ByVal data As String, ByVal len As Integer)
        Dim output As String
        If data IsNot Nothing And item IsNot Nothing Then
            If data.Length > len Then data = data.Substring(0, len) & "..."
            output = Date.Now.ToString("yyyy.MM.dd HH:mm:ss:ff") & " " & item & ": " & data
        Else
            output = "NULL"
        End If
        Console.WriteLine(output)
    End Sub
End Class
