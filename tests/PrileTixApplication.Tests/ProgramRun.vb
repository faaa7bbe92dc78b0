Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Runs the program as its own start does: PrileTixApplication.exe is executed in an application
''' domain of its folder (so My.Application.Info is the program's), with its own arguments. A
''' watcher in that domain notes each form that shows, takes down the text of each message box and
''' closes it (as a user pressing OK would), and closes the main window once it has stayed open.
''' </summary>
Public NotInheritable Class ProgramRun
    Inherits MarshalByRefObject

    Public Seen As New List(Of String)
    Public Messages As New List(Of String)
    Public MainWindowControls As New List(Of String)
    Public MainWindowStayedOpen As Boolean
    Public NotifierType As String
    Public Initialized As Boolean
    Public AppenderName As String
    Public AppenderHasHandler As Boolean
    Public StartPage As String
    Private _mainTicks As Integer
    Private _stop As Boolean

    Public Shared Function Start(ParamArray args() As String) As ProgramRun
        Dim folder As String = IO.Path.GetDirectoryName(GetType(ProgramRun).Assembly.Location)
        Dim domain As AppDomain = AppDomain.CreateDomain("PrileTixApplication", Nothing, New AppDomainSetup With {.ApplicationBase = folder})
        Dim watcher = DirectCast(domain.CreateInstanceFromAndUnwrap(GetType(ProgramRun).Assembly.Location, GetType(ProgramRun).FullName), ProgramRun)
        watcher.Watch()
        Dim ui As New Thread(Sub() domain.ExecuteAssembly(IO.Path.Combine(folder, "PrileTixApplication.exe"), args))
        ui.SetApartmentState(ApartmentState.STA)
        ui.Start()
        Assert.True(ui.Join(TimeSpan.FromMinutes(2)), "the program did not end")
        watcher.Finish()
        Return watcher
    End Function

    Public Sub Watch()
        Dim t As New Thread(AddressOf Poll) With {.IsBackground = True}
        t.Start()
    End Sub

    Private Sub Poll()
        While Not _stop
            Thread.Sleep(50)
            Try
                Look()
            Catch ex As Exception
            End Try
        End While
    End Sub

    Private Sub Look()
        Dim forms As List(Of Form) = Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible).ToList()
        For Each f As Form In forms
            If Not Seen.Contains(f.GetType().Name) Then Seen.Add(f.GetType().Name)
        Next
        ' A message box, or the plain form of a task dialog.
        Dim box As Form = forms.FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm" OrElse f.GetType() Is GetType(Form))
        If box IsNot Nothing Then
            Dim text As String
            If box.GetType() Is GetType(Form) Then
                text = String.Join(" ", AllControls(box).OfType(Of Label)().Select(Function(l) l.Text))
            Else
                text = CStr(box.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(box))
            End If
            If Not Messages.Contains(text) Then Messages.Add(text)
            box.BeginInvoke(New MethodInvoker(AddressOf box.Close))
            Return
        End If
        Dim main As Form = forms.FirstOrDefault(Function(f) f.GetType().Name = "MainForm")
        If main Is Nothing Then Return
        _mainTicks += 1
        If _mainTicks < 40 Then Return
        If Not MainWindowStayedOpen Then
            MainWindowStayedOpen = True
            main.Invoke(New MethodInvoker(Sub() MainWindowControls.AddRange(AllControls(main).Select(Function(c) c.GetType().Name))))
            ReadProgram()
        End If
        main.BeginInvoke(New MethodInvoker(AddressOf main.Close))
    End Sub

    Private Shared Function AllControls(parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

    Private Sub ReadProgram()
        Dim program As Type = Assembly.GetEntryAssembly().GetType("PrileTix.Application.Program")
        Dim notifier As Object = program.GetField("Notifier", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing)
        NotifierType = If(notifier Is Nothing, Nothing, notifier.GetType().Name)
        Initialized = CBool(program.GetField("Initialized", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing))
        Dim browser As Object = program.GetField("BrowserPrimary", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing)
        If browser IsNot Nothing Then StartPage = CStr(browser.Address)
        For Each appender In log4net.LogManager.GetRepository(Assembly.GetEntryAssembly()).GetAppenders().OfType(Of Log4Net.DelegateAppender.Appender)()
            AppenderName = appender.Name
            AppenderHasHandler = appender.LogEventHandler IsNot Nothing
        Next
    End Sub

    Public Sub Finish()
        _stop = True
        If NotifierType Is Nothing Then ReadProgram()
    End Sub
End Class
