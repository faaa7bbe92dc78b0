' Reads settings from an XML document, either loaded from a file or passed in directly. A section
' is a child of the node picked by a resource XPath, and each setting is a child element with key,
' value and optional type attributes. GetSection finds the section node. GetValues turns its
' elements into a string dictionary, and IConfigReaderGeneric_GetValues converts each value
' through ConvertCfgString into a typed object. Each dictionary caches one section at a time and
' is rebuilt when another section is requested or after Reload clears it. An optional exception
' handler is told about missing sections, missing keys and values that fail to convert, and in
' several paths its presence decides between throwing and returning a default.
Imports System.Xml
Imports ConfigReader.Contracts

Public Class Reader
    Implements IConfigReader, IConfigReaderGeneric, IDisposable

#Region "Private members"
    ''' <summary>
    ''' Set only by the FileInfo constructors; while it is Nothing, Reload keeps the current
    ''' document and ConfigFile returns Nothing.
    ''' </summary>
    Private pvtConfigFile As IO.FileInfo = Nothing
    Private pvtDocument As XmlDocument = Nothing
    Private pvtLastSection As String = String.Empty = "#"
    ''' <summary>
    ''' Attribute whose value becomes the dictionary key; the constructors taking Identifier replace
    ''' this default.
    ''' </summary>
    Private pvtUniqueIdent As String = "Name"
    ''' <summary>
    ''' String values cached for the section named in pvtDictSection; Reload sets it to Nothing to
    ''' force a rebuild.
    ''' </summary>
    Private pvtDict As IDictionary(Of String, String) = Nothing
    ''' <summary>
    ''' Typed cache for the section in pvtDictWithTypeSection, each entry pairing the converted
    ''' object with its runtime type.
    ''' </summary>
    Private pvtDictWithType As Dictionary(Of String, Tuple(Of Object, Type)) = Nothing
    Private pvtexceptionHandler As IConfigReader.ExceptionHandler = Nothing
    Private disposedValue As Boolean
    ''' <summary>
    ''' Lowercased name of the section cached in pvtDict; it stays Nothing until a build finishes,
    ''' so an interrupted build is never treated as cached.
    ''' </summary>
    Private pvtDictSection As String = Nothing
    Private pvtDictWithTypeSection As String = Nothing
#End Region

#Region "Constructor"

    ''' <summary>
    ''' Throws FileNotFoundException when the file is absent, otherwise loads it at once through
    ''' Reload; the other FileInfo overloads differ only in also setting the key attribute name and
    ''' the handler.
    ''' </summary>
    Public Sub New(ByVal configFile As IO.FileInfo)
        If configFile.Exists = False Then
            Throw New IO.FileNotFoundException
        Else
            pvtConfigFile = configFile
            Me.Reload()
        End If
    End Sub

    ''' <summary>
    ''' Uses the given document as it is; Reload cannot refresh it because no file is recorded.
    ''' </summary>
    Public Sub New(ByVal configFile As XmlDocument)
        pvtDocument = configFile
    End Sub

    Public Sub New(ByVal configFile As IO.FileInfo, ByVal exceptionHandler As IConfigReader.ExceptionHandler)
        If configFile.Exists = False Then
            Throw New IO.FileNotFoundException
        Else
            pvtConfigFile = configFile
            pvtexceptionHandler = exceptionHandler
            Me.Reload()
        End If
    End Sub

    Public Sub New(ByVal configFile As XmlDocument, ByVal exceptionHandler As IConfigReader.ExceptionHandler)
        pvtDocument = configFile
        pvtexceptionHandler = exceptionHandler
    End Sub

    Public Sub New(ByVal configFile As IO.FileInfo, ByVal Identifier As String)
        If configFile.Exists = False Then
            Throw New IO.FileNotFoundException
        Else
            pvtUniqueIdent = Identifier
            pvtConfigFile = configFile
            Me.Reload()
        End If
    End Sub

    Public Sub New(ByVal configFile As XmlDocument, ByVal Identifier As String)
        pvtUniqueIdent = Identifier
        pvtDocument = configFile
    End Sub

    Public Sub New(ByVal configFile As IO.FileInfo, ByVal Identifier As String, ByVal exceptionHandler As IConfigReader.ExceptionHandler)
        If configFile.Exists = False Then
            Throw New IO.FileNotFoundException
        Else
            pvtUniqueIdent = Identifier
            pvtConfigFile = configFile
            pvtexceptionHandler = exceptionHandler
            Me.Reload()
        End If
    End Sub

    Public Sub New(ByVal configFile As XmlDocument, ByVal Identifier As String, ByVal exceptionHandler As IConfigReader.ExceptionHandler)
        pvtUniqueIdent = Identifier
        pvtDocument = configFile
        pvtexceptionHandler = exceptionHandler
    End Sub
#End Region

#Region "IConfigReader implementation"
    Public ReadOnly Property ConfigFile As IO.FileInfo Implements IConfigReader.ConfigFile, IConfigReaderGeneric.ConfigFile
        Get
            Return pvtConfigFile
        End Get
    End Property

    ''' <summary>
    ''' Clears both caches before the file check, so even a reader built from a document rebuilds
    ''' from it on the next read; a load of unreadable or malformed XML throws, and the catch passes
    ''' that on unchanged.
    ''' </summary>
    Public Sub Reload() Implements IConfigReader.Reload, IConfigReaderGeneric.Reload
        With Me
            Try
                .pvtDict = Nothing
                .pvtDictWithType = Nothing
                If .pvtConfigFile Is Nothing Then Return
                .pvtDocument = New XmlDocument
                .pvtDocument.Load(.pvtConfigFile.FullName)
            Catch
                Throw
            End Try
        End With
    End Sub


    Public Function GetSection(ByVal section As String) As XmlNode Implements IConfigReader.GetSection, IConfigReaderGeneric.GetSection
        ' The node chosen by the resource XPath must exist, since its child list is read without a
        ' null check; names compare case-insensitively, so "Database" matches an element named
        ' database.
        Dim CandidatesResult = From node In pvtDocument.DocumentElement.SelectSingleNode(My.Resources.XPath.SectionNodes).ChildNodes Where node.LocalName.ToLower = section.ToLower Select node
        ' When several children share the name, only the first in document order is used.
        Dim candidate As XmlNode = CType(CandidatesResult.FirstOrDefault, XmlNode)
        If candidate IsNot Nothing Then
            pvtLastSection = section.ToLower
            Return candidate
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Compares the lowercased type name with lowercased .NET type names such as "boolean", "int32"
    ''' or "timespan", plus the resource aliases for Integer and Long, and runs the matching
    ''' TryParse; for example ("Int32", "42") gives a boxed 42 with hasError False, while ("Int32",
    ''' "4x") sets hasError True.
    ''' </summary>
    Private Function ConvertCfgString(ByVal valueType As String, ByVal value As String, ByRef hasError As Boolean) As Object
        Dim retVal As Object = Nothing
        Select Case valueType.ToLower
            Case GetType(Boolean).Name.ToLower
                hasError = Not (Boolean.TryParse(value, retVal))
            Case GetType(Byte).Name.ToLower
                hasError = Not (Byte.TryParse(value, retVal))
            Case GetType(Char).Name.ToLower
                hasError = Not (Char.TryParse(value, retVal))
            Case GetType(DateTime).Name.ToLower
                hasError = Not (DateTime.TryParse(value, retVal))
            Case GetType(Decimal).Name.ToLower
                hasError = Not (Decimal.TryParse(value, retVal))
            Case GetType(Double).Name.ToLower
                hasError = Not (Double.TryParse(value, retVal))
            Case GetType(Guid).Name.ToLower
                hasError = Not (Guid.TryParse(value, retVal))
            Case GetType(Short).Name.ToLower
                hasError = Not (Short.TryParse(value, retVal))
            Case GetType(Integer).Name.ToLower, My.Resources.DataTypes.ConfigReader.DataType_Int
                hasError = Not (Integer.TryParse(value, retVal))
            Case GetType(Long).Name.ToLower, My.Resources.DataTypes.ConfigReader.DataType_Long
                hasError = Not (Long.TryParse(value, retVal))
            Case GetType(SByte).Name.ToLower
                hasError = Not (SByte.TryParse(value, retVal))
            Case GetType(Single).Name.ToLower
                hasError = Not (Single.TryParse(value, retVal))
            Case GetType(String).Name.ToLower
                hasError = False
                retVal = value
            Case GetType(System.TimeSpan).Name.ToLower
                hasError = Not (TimeSpan.TryParse(value, retVal))
            Case GetType(UShort).Name.ToLower
                hasError = Not (UShort.TryParse(value, retVal))
            Case GetType(UInteger).Name.ToLower
                hasError = Not (UInteger.TryParse(value, retVal))
            Case GetType(ULong).Name.ToLower
                hasError = Not (ULong.TryParse(value, retVal))
            Case GetType(Uri).Name.ToLower
                hasError = Not (Uri.TryCreate(value, UriKind.Absolute, retVal))
            ' Unknown type names are reported as errors but still return the raw text.
            Case Else
                hasError = True
                retVal = value
        End Select
        Return retVal
    End Function

    ''' <summary>
    ''' Attribute names compare case-insensitively; a missing attribute or any failure while reading
    ''' attributes gives String.Empty instead of an exception.
    ''' </summary>
    Private Function GetElementAttributeByName(ByVal node As XmlElement, ByVal AttributeName As String) As String
        Try
            Dim attrResult = From attrib As XmlAttribute In node.Attributes Where attrib.Name.ToLower = AttributeName.ToLower Select attrib
            Dim found As XmlAttribute = attrResult.FirstOrDefault
            If found IsNot Nothing Then Return found.Value
            Return String.Empty
        Catch
            Return String.Empty
        End Try
    End Function
    Public Function GetValues(ByVal section As String) As Dictionary(Of String, String) Implements IConfigReader.GetValues
        ' Rebuilds only when nothing is cached or a different section was cached last, so
        ' alternating between two sections parses the XML again on every switch.
        If (pvtDict Is Nothing) Or (pvtDictSection <> section.ToLower) Then
            pvtDict = New Dictionary(Of String, String)
            pvtDictSection = Nothing
            Dim sectNode As XmlNode = GetSection(section)
            If sectNode IsNot Nothing Then
                Dim nodeEnum As IEnumerator = sectNode.ChildNodes.GetEnumerator
                Dim node As XmlNode
                While nodeEnum.MoveNext
                    node = DirectCast(nodeEnum.Current, XmlNode)
                    If TypeOf node Is XmlElement Then
                        Dim childElement As XmlElement = node
                        Dim key As String = GetElementAttributeByName(childElement, pvtUniqueIdent)
                        Dim value As String = GetElementAttributeByName(childElement, My.Resources.XMLAttributes.ValueAttrName)
                        ' Duplicate keys in a section resolve to the last element because the
                        ' earlier entry is removed first; two Port elements with values 80 and 81
                        ' leave Port mapped to "81". Keys stay case-sensitive here, so Port and
                        ' port become separate entries.
                        If pvtDict.ContainsKey(key) Then pvtDict.Remove(key)
                        pvtDict.Add(key, value)
                    End If
                End While
                pvtDictSection = section.ToLower
            Else
                ' The handler is told, yet the exception is still thrown, so callers of GetValues
                ' always receive a missing section as an exception.
                Dim excp As ArgumentException = New ArgumentException(My.Resources.ExceptionMessages.SectionNotFound & section & My.Resources.ExceptionMessages.SectionInFile & If(pvtConfigFile IsNot Nothing, pvtConfigFile.FullName, String.Empty) & My.Resources.ExceptionMessages.SectionMPCRequired)
                If pvtexceptionHandler IsNot Nothing Then
                    pvtexceptionHandler(excp)
                End If
                Throw excp
            End If
        End If
        Return pvtDict
    End Function

    Public Function GetValue(ByVal section As String, ByVal key As String, ByVal [default] As String) As String Implements IConfigReader.GetValue
        Try
            ' Keys match ignoring case; a missing key, or a missing section thrown from GetValues,
            ' ends in the catch.
            Dim values = From keypair As KeyValuePair(Of String, String) In GetValues(section) Where keypair.Key.ToLower = key.ToLower Select keypair
            Return values.First.Value
        Catch
            ' For a missing section the handler therefore hears twice, once from GetValues and
            ' once here; the default is returned whether or not a handler is set.
            If pvtexceptionHandler IsNot Nothing Then
                pvtexceptionHandler.Invoke(New ArgumentException(String.Format(My.Resources.ExceptionMessages.KeyNotFoundOnSection, key)))
            End If
            Return [default]
        End Try
    End Function
    Public Function GetValuesString(ByVal Section As String) As Generic.Dictionary(Of String, String) Implements IConfigReaderGeneric.GetValuesString
        Return GetValues(Section)
    End Function
#End Region

#Region "IConfigReader Generic"

    Public Function IConfigReaderGeneric_GetValues(ByVal section As String) As Dictionary(Of String, Tuple(Of Object, Type)) Implements IConfigReaderGeneric.GetValues
        Try
            ' Same one-section caching as GetValues but kept apart, so string and typed reads of a
            ' section do not disturb each other's cache.
            If (pvtDictWithType Is Nothing) Or (pvtDictWithTypeSection <> section.ToLower) Then
                pvtDictWithType = New Dictionary(Of String, Tuple(Of Object, Type))
                pvtDictWithTypeSection = Nothing
                Dim sectNode As XmlNode = Me.GetSection(section)
                If sectNode IsNot Nothing Then
                    Dim nodeEnum As IEnumerator = sectNode.ChildNodes.GetEnumerator
                    Dim node As XmlNode
                    Dim key As String
                    Dim value As Object
                    While nodeEnum.MoveNext
                        node = nodeEnum.Current
                        If TypeOf node Is XmlElement Then
                            Dim hasError As Boolean = False
                            Dim childElement As XmlElement = node
                            key = GetElementAttributeByName(childElement, pvtUniqueIdent)
                            Dim typeString As String = GetElementAttributeByName(childElement, My.Resources.XMLAttributes.ValueTypeAttrName)
                            Dim valueString As String = GetElementAttributeByName(childElement, My.Resources.XMLAttributes.ValueAttrName)
                            value = Me.ConvertCfgString(typeString, valueString, hasError)
                            ' Elements that fail conversion are left out of the dictionary, and
                            ' with no handler they are dropped without notice.
                            If hasError = False Then
                                Dim typedValue As Tuple(Of Object, Type) = New Tuple(Of Object, Type)(value, value.GetType)
                                If pvtDictWithType.ContainsKey(key) Then pvtDictWithType.Remove(key)
                                pvtDictWithType.Add(key, typedValue)
                            Else
                                If pvtexceptionHandler IsNot Nothing Then
                                    pvtexceptionHandler.Invoke(New ArgumentException(String.Format(My.Resources.ExceptionMessages.ValueValidationError, key, If(pvtConfigFile IsNot Nothing, pvtConfigFile.FullName, String.Empty), valueString)))
                                End If
                            End If
                        End If
                    End While
                    pvtDictWithTypeSection = section.ToLower
                Else
                    Dim excp As ArgumentException = New ArgumentException(My.Resources.ExceptionMessages.SectionNotFound & section & My.Resources.ExceptionMessages.SectionInFile & If(pvtConfigFile IsNot Nothing, pvtConfigFile.FullName, String.Empty) & My.Resources.ExceptionMessages.SectionMPCRequired)
                    ' With a handler, a missing section returns the empty dictionary instead of
                    ' throwing; pvtDictWithTypeSection stays Nothing, so the next call searches
                    ' again.
                    If pvtexceptionHandler IsNot Nothing Then
                        pvtexceptionHandler(excp)
                        Return pvtDictWithType
                    End If
                    Throw excp
                End If
            End If
        Catch ex As Exception
            If pvtexceptionHandler IsNot Nothing Then
                pvtexceptionHandler(ex)
            Else
                Throw
            End If
        End Try
        Return pvtDictWithType
    End Function

    Public Function GetValue(Of T)(ByVal section As String, ByVal key As String, ByVal [default] As T) As T Implements IConfigReaderGeneric.GetValue
        Try
            Dim values = From keypair As KeyValuePair(Of String, Tuple(Of Object, Type)) In Me.IConfigReaderGeneric_GetValues(section) Where keypair.Key.ToLower = key.ToLower Select keypair
            ' A stored object that cannot be turned into T throws and ends in the catch, the same
            ' as a missing key.
            Return CType(values.First.Value.Item1, T)
        Catch
            ' Unlike the string GetValue, this rethrows when no handler is set and returns the
            ' default only when a handler exists.
            If pvtexceptionHandler IsNot Nothing Then
                pvtexceptionHandler.Invoke(New ArgumentException(String.Format(My.Resources.ExceptionMessages.KeyNotFoundOnSection, key)))
            Else
                Throw
            End If
            Return [default]
        End Try
    End Function

#End Region

#Region "IDispore implementation"
    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Only the document reference is dropped; the cached dictionaries remain, and
        ' disposedValue is set even when disposing is False.
        If Not Me.disposedValue Then
            If disposing Then
                pvtDocument = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
