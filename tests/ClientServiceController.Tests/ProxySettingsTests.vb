Imports System.Windows.Forms
Imports ClientService.Contracts
Imports Xunit

''' <summary>The proxy settings dialog of the client-service controller (005).</summary>
Public Class ProxySettingsTests

    Private Shared Function Settings() As ProxySettings
        Return New ProxySettings With {.ProxyUrl = "http://proxy.local:3128/", .ServiceUrl = "http://127.0.0.1:8733/LizenzService",
            .ServiceName = "ClientService", .UseProxyCredantials = True, .UserName = "jo", .PassWord = "secret"}
    End Function

    ''' <summary>Shows the dialog for settings as its caller does; onShown acts on its boxes by name.</summary>
    Private Shared Sub ShowDialog(settings As IProxySettings, onShown As Action(Of ProxySettingsForm, Func(Of String, Control)))
        Using form As New ProxySettingsForm
            AddHandler form.Shown, Sub() onShown(form, Function(name) form.Controls.Find(name, True).Single())
            form.LoadSettings(settings, True)
        End Using
    End Sub

    ''' <summary>Focus leaving a box, as a click on Continue does.</summary>
    Private Shared Sub LeaveBox(box As Control)
        GetType(Control).GetMethod("OnLostFocus", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(box, {EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub DialogShowsTheSettingsAndContinueSavesThem()
        Dim proxy = Settings()
        Dim shown As New List(Of String)
        ShowDialog(proxy, Sub(form, box)
                              For Each name In {"txtHostFriendlyName", "txtHostName", "txtProxyHostName", "txtProxyUrl", "txtProxyPort"}
                                  shown.Add(box(name).Text)
                              Next
                              box("txtHostName").Text = "8080"
                              LeaveBox(box("txtHostName"))
                              box("txtProxyUserPassword").Text = "secret2"
                              DirectCast(box("btnContinue"), Button).PerformClick()
                          End Sub)
        Assert.Equal({"proxy.local", "3128", "http://proxy.local:3128/", "ClientService", "jo"}, shown)
        Assert.True(proxy.WillSave)
        Assert.Equal("proxy.local", proxy.HostName)
        Assert.Equal(8080, proxy.Port)
        Assert.Equal("http://proxy.local:8080/", proxy.ProxyUrl)
        Assert.Equal("http://127.0.0.1:8733/LizenzService", proxy.ServiceUrl)
        Assert.True(proxy.UseProxyCredantials)
        Assert.Equal("jo", proxy.UserName)
        Assert.Equal("secret2", proxy.PassWord)
    End Sub

    <Fact>
    Public Sub DialogClosedWithoutContinueSavesNothing()
        Dim proxy = Settings()
        ShowDialog(proxy, Sub(form, box)
                              box("txtHostName").Text = "8080"
                              form.Close()
                          End Sub)
        Assert.False(proxy.WillSave)
        Assert.Equal(3128, proxy.Port)
    End Sub

    <Fact>
    Public Sub SettingsOfAnotherTypeAreRefusedAndNoDialogOpens()
        Dim opened = False
        Using form As New ProxySettingsForm
            AddHandler form.Shown, Sub()
                                       opened = True
                                       form.Close()
                                   End Sub
            Assert.Throws(Of InvalidCastException)(Sub() form.LoadSettings(New Object(), True))
        End Using
        Assert.False(opened)
    End Sub

End Class
