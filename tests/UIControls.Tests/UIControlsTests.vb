Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports System.Xml
Imports ObjectFactory.Contracts
Imports UIControls.Contracts
Imports UIControls.Contracts.Extensions
Imports Xunit

Public Class UIControlsTests
    Implements IDisposable

    Private Shared ReadOnly OutDir As String = Path.GetDirectoryName(GetType(UIControlsTests).Assembly.Location)
    Private ReadOnly _oldContext As SynchronizationContext = SynchronizationContext.Current
    Private ReadOnly _form As New Form
    Private ReadOnly _factory As IObjectFactory

    ''' <summary>
    ''' A UI thread as the program has it (a shown form, the WinForms context), and the factory
    ''' made as the program makes it, with the mappings of the four keys.
    ''' </summary>
    Public Sub New()
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Dim asm As Assembly = Assembly.LoadFrom(Path.Combine(OutDir, "ObjectFactory.dll"))
        _factory = DirectCast(asm.CreateInstance("ObjectFactory.Factory", True, BindingFlags.CreateInstance, Nothing, Nothing, Nothing, Nothing), IObjectFactory)
        _factory.LoadMappings(New FileInfo(Path.Combine(OutDir, "UIControls.Tests.Mappings.xml")))
        _form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _form.Dispose()
        SynchronizationContext.SetSynchronizationContext(_oldContext)
    End Sub

    Private Function NewGrid() As C1.Win.C1FlexGrid.C1FlexGrid
        Dim grid As New C1.Win.C1FlexGrid.C1FlexGrid With {.Dock = DockStyle.Fill}
        _form.Controls.Add(grid)
        Return grid
    End Function

    ''' <summary>Shows protocol and pumps messages until the view has loaded it.</summary>
    Private Shared Sub ShowAndWait(view As IProtocolView, protocol As IProtocol, style As UIStyle)
        Dim loaded As Integer = -1
        Dim onLoaded As IProtocolView.AfterLoadingEventHandler = Sub(count) loaded = count
        AddHandler view.AfterLoading, onLoaded
        view.ShowProtocol(protocol, style, New Object() {Color.White}, String.Empty, True)
        Dim until As Date = Now.AddSeconds(20)
        While loaded < 0 AndAlso Now < until
            Application.DoEvents()
            Thread.Sleep(5)
        End While
        RemoveHandler view.AfterLoading, onLoaded
        Assert.Equal(protocol.Count(IProtocol.MsgRegion.Log), loaded)
    End Sub

    Private Shared Function DataRows(grid As C1.Win.C1FlexGrid.C1FlexGrid) As List(Of C1.Win.C1FlexGrid.Row)
        Return grid.Rows.Where(Function(r) r.Index >= grid.Rows.Fixed AndAlso Not r.IsNode).ToList()
    End Function

    <Fact>
    Public Sub Notifications_AreCountedListedShownAndClosed()
        Const key As String = "INotifications,com.priviza.UIControls.Contracts"
        Dim import = _factory.Resolve(Of INotifications)(key, "Import", "GAEB import", True)
        import.Info("12 positions read")
        import.Warn(4711, "unit missing", "pos/1")
        import.Error("bad quantity")
        import.Error(17, "bad price")
        Dim licence = _factory.Resolve(Of INotifications)(key, "Licence", "Licenser", False)
        licence.Fatal("no licence")

        ' Counted as the importers count them, under their region and level names.
        Assert.Equal(4, import.Count())
        Assert.Equal(2, import.Count(IProtocol.MsgRegion.Import, IMessage.MessageLevel.Error))
        Assert.Equal(1, import.Count(IProtocol.MsgRegion.MsgText, IMessage.MessageLevel.Warning))
        Assert.Equal(1, import.Count(IProtocol.MsgRegion.Import, IMessage.MessageLevel.Warn))

        ' Listed: each notification and each protocol message reads back what was added.
        Dim warning = import.Items().Cast(Of INotification)().Single(Function(x) x.Level = IMessage.MessageLevel.Warning)
        Assert.Equal(4711, warning.MsgNo)
        Assert.Equal("unit missing", warning.Message)
        Assert.Equal("pos/1", warning.Link)
        Assert.Null(import.Item(1).MsgNo)
        Dim msg = import.ItemById(IProtocol.MsgRegion.Body, warning.Id)
        Assert.Equal(IMessage.MessageLevel.Warning, msg.Level)
        Assert.Equal("unit missing", msg.Items()(0).Msg)

        ' As text: the header carries the header text and the statistics, one line a level.
        Dim text = import.Caption(IProtocol.MsgRegion.Message)
        Assert.Contains("GAEB import", text)
        Assert.EndsWith(IMessage.MessageLevel.Error.ToString() & ": 2 messages", text)
        Assert.DoesNotContain("Statistics", licence.Caption(IProtocol.MsgRegion.Message))

        ' Shown in the notifications view as 007 resolves it, a selected row reported as its notification.
        Dim grid = NewGrid()
        Dim view = _factory.Resolve(Of INotificationsView)("INotificationsView", New Object() {grid, New Bitmap(16, 16)})
        Dim selected As INotification = Nothing
        Dim removed As New List(Of IProtocol)
        AddHandler view.AfterSelectedItemChanged, Sub(n, item) selected = item
        AddHandler view.AfterRemoveProtocol, Sub(p) removed.Add(p)
        ShowAndWait(view, import, UIStyle.DockCenter)
        ShowAndWait(view, licence, UIStyle.DockCenter)
        Assert.Equal(2, view.Count())
        Assert.Equal({"12 positions read", "unit missing", "bad quantity", "bad price", "no licence"}, DataRows(grid).Select(Function(r) CStr(r("msg0"))))
        Assert.True(view.SelectItem(warning.Id))
        Assert.Equal("unit missing", selected.Message)

        ' Close removes the protocol of the selected row; close all removes the rest.
        grid.ContextMenuStrip.Items("Close").PerformClick()
        Assert.Equal(1, view.Count())
        Assert.Contains(import, removed)
        Assert.Equal({"no licence"}, DataRows(grid).Select(Function(r) CStr(r("msg0"))))
        view.ClearAll()
        Assert.Equal(0, view.Count())
        Assert.Empty(DataRows(grid))
        Assert.False(grid.Visible)
    End Sub

    Private Class ComparisonProtocol
        Inherits ProtocolBase
        Public Sub New(name As String)
            MyBase.New(name, Nothing, Nothing, Nothing)
        End Sub
    End Class

    <Fact>
    Public Sub ProtocolView_FillsGridFromProtocol()
        Dim protocol As New ComparisonProtocol("Comparison")
        protocol.Add(IProtocol.MsgRegion.Body, "left", IMessage.MessageLevel.info, True, "Position", New ProtocolItem(1, "01.0010"), New ProtocolItem(Nothing, "equal"))
        protocol.Add(IProtocol.MsgRegion.Body, "right", IMessage.MessageLevel.warn, True, "Position", New ProtocolItem(2, "01.0020"), New ProtocolItem(Nothing, "differs"))
        protocol.Add(IProtocol.MsgRegion.Body, "none", IMessage.MessageLevel.info, False, "Position", New ProtocolItem(3, "01.0030"), New ProtocolItem(Nothing, "hidden"))

        Dim grid = NewGrid()
        Dim view = _factory.Resolve(Of IProtocolView)("protocolView", grid)
        view.SetStatusInfo(IMessage.MessageLevel.info, New Bitmap(16, 16), "Info")
        view.SetStatusInfo(IMessage.MessageLevel.warn, New Bitmap(16, 16), "Warning")
        Dim selected As IMessage = Nothing
        AddHandler view.AfterSelectedItemChanged, Sub(p, m) selected = m
        ShowAndWait(view, protocol, UIStyle.Office2010Blue)

        ' One header node, then the visible messages with their level shown as its status caption.
        Assert.True(grid.Rows(grid.Rows.Fixed).IsNode)
        Dim rows = DataRows(grid)
        Assert.Equal({"01.0010", "01.0020"}, rows.Select(Function(r) CStr(r("msg0"))))
        Assert.Equal({"equal", "differs"}, rows.Select(Function(r) CStr(r("msg1"))))
        Assert.Equal({"Info", "Warning"}, rows.Select(Function(r) CStr(r("level"))))
        Assert.Equal(protocol.Id, rows(1)("protocolid"))

        ' Selecting a message by id reports the message, read back from the protocol.
        Assert.True(view.SelectItem(2))
        Assert.Equal(2, selected.Id)
        Assert.Equal("right", selected.Source)
        Assert.Equal(IMessage.MessageLevel.warn, selected.Level)
        Assert.Equal("differs", selected.Items()(1).Msg)
        Assert.False(view.SelectItem(3))
        Assert.Contains("differs", protocol.ToXml())

        ' Shown again, the protocol keeps one header and its rows once.
        ShowAndWait(view, protocol, UIStyle.Office2010Blue)
        Assert.Equal(1, view.Count())
        Assert.Equal({"01.0010", "01.0020"}, DataRows(grid).Select(Function(r) CStr(r("msg0"))))
    End Sub

    ''' <summary>A position node read from an XML element, as the compare part reads its positions.</summary>
    Private Class XmlPosition
        Inherits ListNodeBase
        Public Sub New(element As XmlElement, parentId As Integer)
            _Id = CInt(element.GetAttribute("id"))
            _ParentId = parentId
            Text = element.GetAttribute("oz")
        End Sub
    End Class

    Private Shared Sub ReadPositions(element As XmlElement, parentId As Integer, nodes As List(Of IListNode))
        Dim node As New XmlPosition(element, parentId)
        nodes.Add(node)
        For Each child As XmlElement In element.SelectNodes("pos")
            ReadPositions(child, node.Id, nodes)
        Next
    End Sub

    <Fact>
    Public Sub TreeController_FillsTreeFromXmlNodes_AndReportsSelectedNode()
        Dim doc As New XmlDocument
        doc.LoadXml("<pos id='1' oz='LV'><pos id='2' oz='01'><pos id='4' oz='01.0010'/></pos><pos id='3' oz='02'/></pos>")
        Dim nodes As New List(Of IListNode)
        ReadPositions(doc.DocumentElement, 0, nodes)

        Dim tree As New FastTree.FastTree With {.Dock = DockStyle.Fill}
        _form.Controls.Add(tree)
        Dim controller = _factory.Resolve(Of ITreeViewController)("xmlEnterprise", tree, New ImageList)
        Dim reported As New List(Of KeyValuePair(Of IListNode, Boolean))
        AddHandler controller.NodeSelectionChanged, Sub(n, s) reported.Add(New KeyValuePair(Of IListNode, Boolean)(n, s))
        controller.DataSource = nodes
        controller.Show(nodes(0))
        Assert.Equal(4, controller.NodeCount)

        ' Expanded, the tree shows every position in document order.
        Dim leaf = nodes.Single(Function(n) n.Id = 4)
        Assert.Equal(-1, tree.GetItemIndexOfNode(leaf))
        controller.ExpandAll()
        Assert.Equal({0, 1, 2, 3}, nodes.Select(Function(n) tree.GetItemIndexOfNode(n)))

        ' A selection is reported with its node and set on the node; the next one unselects it.
        Assert.True(controller.SelectItem(tree.GetItemIndexOfNode(leaf)))
        Assert.True(leaf.Selected)
        Assert.Same(leaf, controller.SelectedNodes().Cast(Of IListNode)().Single())
        Assert.True(controller.SelectItem(tree.GetItemIndexOfNode(nodes(3))))
        Assert.False(leaf.Selected)
        Assert.Equal({"01.0010:True", "01.0010:False", "02:True"}, reported.Select(Function(r) r.Key.Text & ":" & r.Value.ToString()))
    End Sub

End Class
