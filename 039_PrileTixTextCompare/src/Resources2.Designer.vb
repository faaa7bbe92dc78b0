Option Strict On
Option Explicit On

'''<summary>
'''  Eine stark typisierte Ressourcenklasse zum Suchen von lokalisierten Zeichenfolgen usw.
'''</summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
 Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
Friend Module Resources2

  Private resourceMan As Global.System.Resources.ResourceManager

  Private resourceCulture As Global.System.Globalization.CultureInfo

  '''<summary>
  '''  Gibt die zwischengespeicherte ResourceManager-Instanz zurück, die von dieser Klasse verwendet wird.
  '''</summary>
  Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
    Get
      If Object.ReferenceEquals(resourceMan, Nothing) Then
        Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("PrileTix.TextCompare.Resources", GetType(Resources2).Assembly)
        resourceMan = temp
      End If
      Return resourceMan
    End Get
  End Property

  '''<summary>
  '''  Liefert die Kultur, die für alle Ressourcenzuordnungen dieser Klasse verwendet wird.
  '''</summary>
  Friend Function GetCulture() As Global.System.Globalization.CultureInfo
    Return resourceCulture
  End Function

  '''<summary>
  '''  Überschreibt die CurrentUICulture-Eigenschaft des aktuellen Threads für alle
  '''  Ressourcenzuordnungen, die diese stark typisierte Ressourcenklasse verwenden.
  '''</summary>
  Friend Sub SetCulture(value As Global.System.Globalization.CultureInfo)
    resourceCulture = value
  End Sub

  '''<summary>
  '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
  '''</summary>
  Friend Function GetBitmap1() As System.Drawing.Bitmap
    Dim obj As Object = ResourceManager.GetObject("Notification_Error", resourceCulture)
    Return CType(obj, System.Drawing.Bitmap)
  End Function

  '''<summary>
  '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
  '''</summary>
  Friend Function GetBitmap2() As System.Drawing.Bitmap
    Dim obj As Object = ResourceManager.GetObject("Notification_Information", resourceCulture)
    Return CType(obj, System.Drawing.Bitmap)
  End Function

  '''<summary>
  '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
  '''</summary>
  Friend Function GetBitmap3() As System.Drawing.Bitmap
    Dim obj As Object = ResourceManager.GetObject("Notification_Ok", resourceCulture)
    Return CType(obj, System.Drawing.Bitmap)
  End Function

  '''<summary>
  '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
  '''</summary>
  Friend Function GetBitmap4() As System.Drawing.Bitmap
    Dim obj As Object = ResourceManager.GetObject("Notification_Warning", resourceCulture)
    Return CType(obj, System.Drawing.Bitmap)
  End Function

  '''<summary>
  '''  Sucht eine lokalisierte Ressource vom Typ System.Byte[].
  '''</summary>
  Friend Function GetBytes1() As Byte()
    Dim obj As Object = ResourceManager.GetObject("OZCodes", resourceCulture)
    Return CType(obj, Byte())
  End Function

  '''<summary>
  '''  Sucht eine lokalisierte Ressource vom Typ System.Byte[].
  '''</summary>
  Friend Function GetBytes2() As Byte()
    Dim obj As Object = ResourceManager.GetObject("Pics32x32", resourceCulture)
    Return CType(obj, Byte())
  End Function

  '''<summary>
  '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
  '''</summary>
  Friend Function GetBitmap5() As System.Drawing.Bitmap
    Dim obj As Object = ResourceManager.GetObject("Protocol", resourceCulture)
    Return CType(obj, System.Drawing.Bitmap)
  End Function
End Module
