Namespace Global.TTI.Foundation

  ''' <summary>
  ''' Names that PluginBase resolves a plug-in's configuration by: the factory key of the config
  ''' reader (the key Core and the plug-in controller use) and the config file in the plug-in's
  ''' folder (the file the plug-in controller scans for).
  ''' </summary>
  Public NotInheritable Class BaseConstants
    Public Const cn_ConfigReader_Manager As String = "ConfigReader"
    Public Const cn_BaseConfigFile As String = "config.gplugin"
  End Class

End Namespace
