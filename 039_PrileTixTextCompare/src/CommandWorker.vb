Imports System.ComponentModel
Imports System.IO
Imports ConfigReader.Contracts
Imports PrileTix.Compare.Contracts
Imports PrileTix.Contracts
Imports PrileTix.Import.Contracts
Imports PrileTix.TextCompare.Contracts
Imports log4net
Imports ObjectFactory.Contracts
Imports UIControls.Contracts
Imports IWorkSpace = PrileTix.TextCompare.Contracts.IWorkSpace
Imports ISettings = PrileTix.Compare.Contracts.ISettings

''' <summary>
''' Batch worker that reads OldVersion, NewVersion and Template from the section "UnitTest
''' TextCompare", compares both files and writes a protocol.
''' </summary>
Public Class CommandWorker
  Inherits PrileTix.Contracts.CommandWorkerBase
  Private _Logger As ILog = LogManager.GetLogger(GetType(CommandWorker))

#Region "Member"


  Dim m_WeigthSettings As PrileTix.Compare.Contracts.ISettings = Nothing


#End Region

  Public Sub New(factory As IObjectFactory, configFile As FileInfo)
    MyBase.New(factory, configFile)
  End Sub

  Public Overrides Sub Work(sender As Object, e As DoWorkEventArgs)
    Try
      Work_Compare(sender, e)
    Catch
      Throw
    End Try
  End Sub
  ''' <summary>
  ''' Setzt die Einstellungen für das Prüfprofile der Klasse Compare 
  ''' </summary>
  ''' <param name="template"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Private Function SetCheckProfileSettings(template As PrileTix.Compare.Contracts.ITemplate) As PrileTix.Compare.Contracts.ITemplate
    Try
      If template Is Nothing Then
        Return Nothing
      End If

      '' *** Section Checklist

      template.TemplateName = "Prüfprofil"
      ' Marks the check profile as protected and pins the fixed values below.
      template.IsProtected = True
      template.CompareMethod = ISettings.enCompareMethods.AnhandLangtext
      template.Sync = ISettings.enSynchronize.Kurztext
      template.CheckOZFormat = False
      template.ReplaceUnits = False
      template.ReplaceUmlauts = False

      template.DSpace = False

      ' Both sides synchronise on field "1".
      template.SyncFieldLeft = "1"
      template.SyncFieldRight = "1"

      template.SpaceLines = False
      template.CaseSensitive = False


      '' *** Section Weight Long-/ShortText

      template.WeightTextLength = False

      ' Long text and short text are weighted equally.
      template.WeightMethod = ISettings.enWeightMethod.gleich

      ' Clear empties the existing list instance before it is replaced, so anything else holding
      ' that list sees it empty.
      template.PosFieldSettings.Clear()
      ' Needs m_WeigthSettings, which is assigned in Work_Compare before this is called. Any
      ' exception here is passed on to the caller.
      template.PosFieldSettings = m_WeigthSettings.LoadFieldSettings(template)

      Return template

    Catch
      ' Every failure is passed on, so the caller gets the error instead of a missing template.
      Throw
    End Try

  End Function

  Private Sub Work_Compare(sender As Object, e As DoWorkEventArgs)
    Try
      Dim config = Factory.Resolve(Of IConfigReader)("ConfigReader.ConfigReader", ConfigFile)
      Dim oldFile As FileInfo = New FileInfo(config.GetValue("UnitTest TextCompare", "OldVersion", String.Empty))
      ' Both files are checked before any plugin is resolved, so a missing file fails early. The
      ' exception names the config key.
      If Not oldFile.Exists Then
        Throw New ArgumentException("Datei '" & oldFile.FullName & "' existiert nicht!", "OldVersion")
      Else
        _Logger.Info("Oldversion: " & oldFile.FullName)
      End If
      Dim newFile As FileInfo = New FileInfo(config.GetValue("UnitTest TextCompare", "NewVersion", String.Empty))
      If Not newFile.Exists Then
        Throw New ArgumentException("Datei '" & newFile.FullName & "' existiert nicht!", "NewVersion")
      Else
        _Logger.Info("Newversion: " & newFile.FullName)
      End If

      ' The cast to the concrete TextCompare throws InvalidCastException if the factory returns
      ' another IPlugin.
      Dim textComparer As TextCompare = CType(Factory.Resolve(Of IPlugin)("PrileTix.TextCompare.TextCompare"), TextCompare)
      ' The settings are resolved relative to the folder of the executing assembly, not the
      ' working directory.
      Dim configPath As New DirectoryInfo(Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location))
      Dim plugIn As ICore = Factory.Resolve(Of ICore)("PrileTix.Common.Contracts.ICore")
      Dim settings As ISettings = Factory.Resolve(Of ISettings)("PrileTix.Compare.Settings", Factory, plugIn, configPath)


      m_WeigthSettings = settings
      ' Without settings the worker ends quietly, with no comparison and no protocol.
      If Not settings Is Nothing Then
        Dim _compareUnit As ICompareUnit = Nothing
        Dim currentProtocol As Protocol = Nothing

        Dim objProtocol As New Protocol(textComparer, settings, "UnitTest")
        ' The protocol is closed whenever the settings say it should not be shown.
        objProtocol.IsClosed = Not settings.ShowProtocol
        currentProtocol = objProtocol
        _compareUnit = New CompareUnit(Factory, textComparer.Name & " - Protokoll", settings, currentProtocol)
        If Not _compareUnit Is Nothing Then

          textComparer.LoadFiles(_compareUnit, New String() {oldFile.FullName, newFile.FullName})

          _compareUnit.LVLeft = textComparer.LoadLV(_compareUnit.FileList.Item(0), settings)
          ' Relies on FileList keeping the order passed to LoadFiles: index 0 (old version) goes
          ' left and index 1 (new version) goes right.
          _compareUnit.LVRight = textComparer.LoadLV(_compareUnit.FileList.Item(1), settings)

          ' This same list instance is handed to AutoCompare and then to WriteProtocol.
          Dim _comparedList As IList(Of IComparedPos) = New List(Of IComparedPos)

          'template
          Dim templateName As String = config.GetValue("UnitTest TextCompare", "Template", "Prüfprofil")
          ' A template the settings cannot supply makes this Nothing. The comparison and
          ' protocol are then skipped with no error.
          Dim _template = textComparer.GetTemplate(templateName, settings)
          If Not _template Is Nothing Then
            If settings.License = ISettings.enLicense.Lizenziert_Free Then
              ' Only the Lizenziert_Free license gets this override. It replaces whatever the
              ' configured template held with the fixed check-profile values.
              _template = SetCheckProfileSettings(_template)
            End If
            textComparer.AutoCompare(_compareUnit, _comparedList, _template)
            ' The protocol is written only if the compare unit carries one. Here the constructor
            ' always receives the protocol built above.
            If Not _compareUnit.Protocol Is Nothing Then
              ' Creates a per-plugin folder under the temp path, for example
              ' Protocol_<Description>, if it is missing.
              Dim dirAp As New DirectoryInfo(Path.Combine(Path.GetTempPath(), "Protocol_" & textComparer.Description))
              If Not dirAp.Exists Then dirAp.Create()
              textComparer.WriteProtocol(_compareUnit.Protocol, _comparedList, _compareUnit.LVLeft, _compareUnit.LVRight, settings)
            End If
          End If
        End If
      End If
    Catch
      Throw
    End Try
  End Sub
End Class

#Region "Class CompareUnit"

''' <summary>
''' Klasse für die zu vergleichende Einheit z.B. Angebot und AG-Liste
''' </summary>
''' <remarks></remarks>
Public Class CompareUnit
  Implements ICompareUnit

#Region "Member"

  Private _Factory As IObjectFactory = Nothing
  Private _FileList As IList(Of FileListItem) = New List(Of FileListItem)
  Private _Settings As ISettings = Nothing
  Private _Template As ITemplate = Nothing
  Private _LVLeft As ILV = Nothing
  Private _LVRight As ILV = Nothing
  Private _WorkSpace As IWorkSpace = Nothing
  Private _ComparedList As IList(Of IComparedPos) = Nothing
  Private _Protocol As UIControls.Contracts.IProtocol = Nothing
  Private _Notifications As IProtocols = Nothing

  Private _Name As String = String.Empty

#End Region

#Region "Constructor"

  ''' <summary>
  '''Erzeugt eine Instanz der Klasse CompareUnit
  ''' </summary>
  ''' <param name="factory"></param>
  ''' <param name="name"></param>
  ''' <remarks></remarks>
  Public Sub New(factory As IObjectFactory, name As String, ByRef settings As ISettings, protocol As UIControls.Contracts.IProtocol)
    ' Set before the Try, so the name is kept even when the rest of construction fails.
    Me._Name = name
    Try
      Try
        Me._Factory = factory
        Me._Settings = settings


        Me._Template = settings.Templates.CurrentTemplate


      Catch ex As Exception
        Me._Settings = settings
      End Try
      Me._Protocol = protocol
      ' Needs a non-null factory; otherwise construction throws here.
      Me._Notifications = Me._Factory.Resolve(Of IProtocols)("PrileTix.Common.Contracts.IProtocols")
    Catch
      Throw
    End Try
  End Sub

#End Region

#Region "Property"

  ''' <summary>
  ''' Ruft die Einstellungen ab oder legt sie fest.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property Settings As ISettings Implements ICompareUnit.Settings
    Get
      Return Me._Settings
    End Get
    Set(value As ISettings)
      Me._Settings = value
    End Set
  End Property

  ''' <summary>
  ''' Ruft die aktuelle Vorlage ab oder legt sie fest.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property CurrentTemplate As ITemplate Implements ICompareUnit.CurrentTemplate
    Get
      Return Me._Template
    End Get
    Set(value As ITemplate)
      Me._Template = value
    End Set
  End Property

  ''' <summary>
  ''' Ruft die FileListe ab.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property FileList As IList(Of FileListItem) Implements ICompareUnit.FileList
    Get
      Return Me._FileList
    End Get
    Set(value As IList(Of FileListItem))
      Me._FileList = value
    End Set
  End Property

  ''' <summary>
  ''' Ruft die linke Leistungsverzeichnisschnitstelle ab oder legt diese fest.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property LVLeft As ILV Implements ICompareUnit.LVLeft
    Get
      Return Me._LVLeft
    End Get
    Set(value As ILV)
      Me._LVLeft = value
    End Set
  End Property

  ''' <summary>
  ''' Ruft die rechte Leistungsverzeichnisschnitstelle ab oder legt diese fest.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property LVRight As ILV Implements ICompareUnit.LVRight
    Get
      Return Me._LVRight
    End Get
    Set(value As ILV)
      Me._LVRight = value
    End Set
  End Property

  ''' <summary>
  ''' Ruft die Liste der vergleichenen Positionen des Leistungsverzeichnisses ab oder legt diese fest.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property ComparedList As IList(Of IComparedPos) Implements ICompareUnit.ComparedList
    Get
      Return Me._ComparedList
    End Get
    Set(value As IList(Of IComparedPos))
      Me._ComparedList = value
    End Set
  End Property

  ''' <summary>
  ''' Liefert den Name der Vergleicheinheit wie Angebot und AG-Liste
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property Name As String Implements ICompareUnit.Name
    Get
      Return Me._Name
    End Get
  End Property

  ''' <summary>
  ''' Liefert das Artefkt Protokoll
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property Protocol As UIControls.Contracts.IProtocol Implements ICompareUnit.Protocol
    Get
      Return Me._Protocol
    End Get
  End Property

  ''' <summary>
  ''' Liefert das Notifications
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public ReadOnly Property Notifications As IProtocols Implements ICompareUnit.Notifications
    Get
      Return Me._Notifications
    End Get
  End Property

#End Region

#Region "Public Methods"

  ''' <summary>
  ''' Vorbereitung zum entfernen der Instanz
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub Terminate() Implements ICompareUnit.Terminate
    Try
      Terminate_Internal()
    Catch
      Throw
    End Try
  End Sub

#End Region

#Region "Private Methods"

  ''' <summary>
  ''' Privat Prozedure zum entfernen der Instanz
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub Terminate_Internal()
    Try
      ' Clears the list instance itself, which the FileList setter may share with other holders.
      If Not Me._FileList Is Nothing Then Me._FileList.Clear()
      Me._LVLeft = Nothing
      Me._LVRight = Nothing
      Me._Protocol = Nothing
      Finalize()
    Catch
      Throw
    End Try
  End Sub

#End Region

End Class

#End Region
