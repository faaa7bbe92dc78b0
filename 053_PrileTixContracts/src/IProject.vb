''' <summary>
''' A project that a plug-in opens or saves (IPlugin.WillProjectOpen/Save/SaveAs).
''' </summary>
Public Interface IProject
End Interface
