Imports PrileTix.Compare.Contracts
Imports System.ComponentModel
Imports System.Reflection

''' <summary>
''' Maps one main unit to its alternative spellings, which are held in a single string divided by
''' Separator.
''' </summary>
<Serializable()> _
Public Class UnitReplacement
    Implements PrileTix.Compare.Contracts.IUnitReplacement
    Implements ComponentModel.INotifyPropertyChanged

#Region "constructor"
    ''' <summary>
    ''' Initialize instance of UnitReplacement class.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Initialize la new instance of UnitReplacement class.
    ''' </summary>
    ''' <param name="unit">Main unit to display.</param>
    ''' <param name="separator">Character that defines the separator between unit replacements.</param>
    Public Sub New(ByVal unit As String, ByVal separator As String)
        ' The fields are written directly, so no PropertyChanged event is raised while the
        ' instance is built.
        Try
            _Unit = unit
            _Separator = separator
        Catch
            Throw
        End Try
    End Sub
#End Region

#Region "INotifyPropertyChanged"
    ''' <summary>
    ''' Raised by the Replacements, Separator and Unit setters; the UnitReplacement setter does not
    ''' raise it.
    ''' </summary>
    Public Event PropertyChanged As ComponentModel.PropertyChangedEventHandler Implements ComponentModel.INotifyPropertyChanged.PropertyChanged
    Private Sub NotifyPropertyChanged(ByVal info As String)
        Try
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
        Catch
            Throw
        End Try
    End Sub

#End Region

#Region "Public properties"


    ''' <summary>
    ''' Gets or sets the possible replacements of the unit, divided by the separator.
    ''' </summary>
    ''' <returns>The possible replacements of the unit.</returns>
    Public Property Replacements As String Implements Contracts.IUnitReplacement.Replacements
        Get
            Return _Replacements
        End Get
        Set(value As String)
            _Replacements = value
            NotifyPropertyChanged("Replacements")
        End Set
    End Property
    Private _Replacements As String = String.Empty

    ''' <summary>
    ''' Gets or sets the character that separates the possible replacements.
    ''' </summary>
    ''' <returns>The character that separates the possible replacements.</returns>
    Public Property Separator As String Implements Contracts.IUnitReplacement.Separator
        Get
            Return _Separator
        End Get
        Set(value As String)
            _Separator = value
            NotifyPropertyChanged("Separator")
        End Set
    End Property
    Private _Separator As String = String.Empty

    ''' <summary>
    ''' Gets or sets the main unit of entity.
    ''' </summary>
    ''' <returns>The main unit of entity.</returns>
    Public Property Unit As String Implements Contracts.IUnitReplacement.Unit
        Get
            Return _Unit
        End Get
        Set(value As String)
            _Unit = value
            NotifyPropertyChanged("Unit")
        End Set
    End Property
    Private _Unit As String = String.Empty

    ''' <summary>
    ''' Gets a dictionary that contains the possible replacements with the respective unit.
    ''' </summary>
    ''' <returns>The dictionary witht the possibles replacements.</returns>
    Public Property UnitReplacement As IDictionary(Of String, String) Implements Contracts.IUnitReplacement.UnitReplacement
        Get
            Return _UnitReplacement
        End Get
        Set(value As IDictionary(Of String, String))
            _UnitReplacement = value
        End Set
    End Property
    Private _UnitReplacement As IDictionary(Of String, String) = New Dictionary(Of String, String)
#End Region

#Region "Public methods"
    Private Sub FillDictionary(ByVal dico As IDictionary(Of String, String), ByVal list As String)
        Try
            If dico Is Nothing Then Return
            Dim values As IList(Of String) = New List(Of String)
            values = list.Split(CChar(Separator)).ToList
            For Each val As String In values
                If Not dico.ContainsKey(val) Then
                    dico.Add(val, _Unit)
                End If
            Next
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Creates a new object that is a copy of the current instance.
    ''' </summary>
    ''' <returns>A new object that is a copy of this instance. The copy must not refer to the same data as the original but the data must be equal in each property.</returns>
    Public Function Clone() As Contracts.IUnitReplacement Implements Contracts.IUnitReplacement.Clone
        Try
            Dim _Return As Contracts.IUnitReplacement = New UnitReplacement
            ' CopyTo sets each property through the copy's setters, so the copy raises its own
            ' PropertyChanged events before any handler can be attached to it.
            CopyTo(_Return)
            Return _Return
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns a list representation of replacements.
    ''' </summary>
    ''' <returns>A list of possible replacements.</returns>
    Public Function ToList() As IList(Of String) Implements Contracts.IUnitReplacement.ToList
        ' A Replacements value of Nothing makes the Split call throw.
        Dim lList As IList(Of String)
        ' Only the first character of Separator is used for splitting. Example: "kmh;kmstd" with
        ' ";" gives "kmh" and "kmstd". "a;;b" gives three entries, the middle one empty, because
        ' empty entries are kept.
        lList = _Replacements.Split(CChar(Separator)).ToList
        Return lList
    End Function
#End Region

#Region "Private methods"
    ''' <summary>
    ''' Copies the property values from this instance to the target.
    ''' </summary>
    ''' <param name="target">The object that receives the property values.</param>
    Private Sub CopyTo(ByVal target As IUnitReplacement)
        Try
            ' Get source properties
            Dim lvProperties As PropertyInfo() = Me.GetType().GetProperties()
            For Each lvProperty As PropertyInfo In lvProperties
                ' If I can read
                If lvProperty.CanRead Then
                    ' If I can write
                    Dim lvTargetProperty As PropertyInfo = target.GetType().GetProperty(lvProperty.Name)
                    If Not lvTargetProperty Is Nothing AndAlso lvTargetProperty.CanWrite AndAlso lvTargetProperty.CanWrite Then
                        ' A property is copied only when the target has a writable public property
                        ' of the same name; other properties keep the target's defaults.
                        Dim lvValue As Object = lvProperty.GetValue(Me, Nothing)
                        If TypeOf lvValue Is IDictionary(Of String, String) Then lvValue = New Dictionary(Of String, String)(DirectCast(lvValue, IDictionary(Of String, String)))
                        lvTargetProperty.SetValue(target, lvValue, Nothing)
                    End If
                End If
            Next
        Catch
            Throw
        End Try
    End Sub
#End Region

End Class
