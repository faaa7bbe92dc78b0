Imports System

'''<summary>
'''  一個強型別資源類別，用來尋找當地語系化的字串等等。
'''</summary>
<Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
 Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
Friend Module LocalizedResources
    
    Private _resourceManager As Global.System.Resources.ResourceManager
    
    Private _resourceCulture As Global.System.Globalization.CultureInfo
    
    '''<summary>
    '''  傳回這個類別使用的快取的 ResourceManager 執行個體。
    '''</summary>
    Friend Function GetResourceManager() As Global.System.Resources.ResourceManager
        If Object.ReferenceEquals(_resourceManager, Nothing) Then
            Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("My.WinForms.Binding.Resources.ResourceUtils", GetType(LocalizedResources).Assembly)
            _resourceManager = temp
        End If
        Return _resourceManager
    End Function
    
    Friend Function GetResourceCulture() As Global.System.Globalization.CultureInfo
        Return _resourceCulture
    End Function
    
    '''<summary>
    '''  覆寫目前執行緒的 CurrentUICulture 屬性，對象是所有
    '''  使用這個強型別資源類別的資源查閱。
    '''</summary>
    Friend Sub SetResourceCulture(ByVal value As Global.System.Globalization.CultureInfo)
        _resourceCulture = value
    End Sub
End Module
