' Replaces the embedded browser's right-click menu with two custom entries through CefSharp's
' context menu handler. OnBeforeContextMenu rebuilds the menu model each time a menu opens.
' OnContextMenuCommand and RunContextMenu both return False, so this class handles no command
' itself and does not draw the menu.
Imports CefSharp

NotInheritable Class BrowserContextMenu
	Implements IContextMenuHandler
	Public Sub OnBeforeContextMenu(ByVal browserControl As IWebBrowser, ByVal browser As IBrowser, ByVal frame As IFrame, ByVal contextMenuParams As IContextMenuParams, ByVal model As IMenuModel) Implements IContextMenuHandler.OnBeforeContextMenu
		' Clearing first drops the browser's standard items; without it the two entries would be
		' appended to them.
		model.Clear()

		' Command ids are cast from plain integers, so a command handler would have to match on
		' 100 and 101.
		model.AddItem(CType(100, CefMenuCommand), "Text")
		model.AddItem(CType(101, CefMenuCommand), "Text2")
	End Sub

	Public Function OnContextMenuCommand(ByVal browserControl As IWebBrowser, ByVal browser As IBrowser, ByVal frame As IFrame, ByVal contextMenuParams As IContextMenuParams, ByVal commandId As CefMenuCommand, ByVal eventFlags As CefEventFlags) As Boolean Implements IContextMenuHandler.OnContextMenuCommand
		' False reports every command, including 100 and 101, as not handled here.
		Return False
	End Function

	Public Sub OnContextMenuDismissed(ByVal browserControl As IWebBrowser, ByVal browser As IBrowser, ByVal frame As IFrame) Implements IContextMenuHandler.OnContextMenuDismissed
	End Sub

	Public Function RunContextMenu(ByVal browserControl As IWebBrowser, ByVal browser As IBrowser, ByVal frame As IFrame, ByVal contextMenuParams As IContextMenuParams, ByVal model As IMenuModel, ByVal callback As IRunContextMenuCallback) As Boolean Implements IContextMenuHandler.RunContextMenu
		' False lets CefSharp show the menu itself, using the model built above.
		Return False
	End Function
End Class
