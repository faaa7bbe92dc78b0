Imports System.Windows.Forms
Imports WebBrowser.Contracts
Imports Xunit

Public Class BrowserTests

    <Fact>
    Public Sub BrowserTakesAnAddressAndReportsIt()
        ' 007 GetPluginView: New Browser(handler), then Address = the start page, shown through Control.
        Dim browser As IWebBrowser = New WebBrowser.Chrome.Browser(Nothing)
        Assert.Equal(IWebBrowser.Config.GoogleURL, browser.Address)
        Dim page = IO.Path.Combine(IO.Path.GetTempPath(), "browser", "html", "index_de.html")
        browser.Address = page
        Assert.Equal(page, browser.Address)
        Using host As New Form()
            host.Controls.Add(browser.Control)
            Assert.Same(host, browser.Control.Parent)
        End Using
        browser.Dispose()
    End Sub

End Class
