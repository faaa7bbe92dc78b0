Imports PrileTix.Compare.Contracts

''' <summary>
''' Describes how one position field takes part in a comparison: its name, threshold, field type,
''' whether it is selected, a weight factor and a conformity value. It is marked Serializable so it
''' can be carried inside a binary-serialized template. Clone makes a new instance and copies by
''' reflection every public property that can be read here and written on the target, so a property
''' added later is copied as long as it has a public getter and setter. The values pass through the
''' target's setters, so their range checks apply again.
''' </summary>
<Serializable()> _
Public Class PosFieldSetting
    Implements Contracts.IPosFieldSetting


#Region "Membervariables"

    Private _FieldName As String = String.Empty
    ''' <summary>
    ''' Starts at 100; the setter below accepts only values above 0 up to 100, so unlike
    ''' LVPosField.Threshold a threshold of 0 cannot be set.
    ''' </summary>
    Private _FieldThreshold As Double = 100
    Private _FieldType As Contracts.IPosFieldSetting.enFieldType = Contracts.IPosFieldSetting.enFieldType.Normal
    Private _SelectedField As Boolean = False
    ''' <summary>
    ''' Starts at 0, which the setter itself rejects, so once a weight from 1 to 100 is set it
    ''' cannot return to 0.
    ''' </summary>
    Private _WeightFactor As Integer = 0

#End Region

#Region "Constructor"

    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region "Eigenschaften"

    Public Property FieldName() As String Implements IPosFieldSetting.FieldName
        Get
            Return Me._FieldName
        End Get
        Set(Value As String)
            Me._FieldName = Value
        End Set
    End Property

    Public Property FieldThreshold() As Double Implements IPosFieldSetting.FieldThreshold
        Get
            Return _FieldThreshold
        End Get
        Set(Value As Double)
            If (Value > 0) And (Value <= 100) Then
                _FieldThreshold = Value
            End If

        End Set
    End Property

    Public Property FieldType() As Contracts.IPosFieldSetting.enFieldType Implements Contracts.IPosFieldSetting.FieldType
        Get
            Return _FieldType
        End Get
        Set(Value As Contracts.IPosFieldSetting.enFieldType)
            _FieldType = Value
        End Set
    End Property

    Public Property SelectedField() As Boolean Implements IPosFieldSetting.SelectedField
        Get
            Return _SelectedField
        End Get
        Set(value As Boolean)
            _SelectedField = value
        End Set
    End Property

    Public Property WeightFactor() As Integer Implements IPosFieldSetting.WeightFactor
        Get
            Return Me._WeightFactor
        End Get
        Set(Value As Integer)
            If (Value > 0) And (Value <= 100) Then Me._WeightFactor = Value
        End Set
    End Property

    ''' <summary>
    ''' Auto-implemented with no range check, starting at 0.
    ''' </summary>
    Public Property Conformity As Double Implements IPosFieldSetting.Conformity

    Public Function Clone() As IPosFieldSetting Implements IPosFieldSetting.Clone
        Try
            Return iClone()
        Catch
            Throw
        End Try
    End Function

#End Region

#Region "ItemToItem Cloning"

    Private Function iClone() As IPosFieldSetting
        Try
            Dim retItem As IPosFieldSetting = New PosFieldSetting
            iCloneTo(retItem)
            Return retItem
        Catch
            Throw
        End Try
    End Function

    Private Sub iCloneTo(ByVal target As IPosFieldSetting)
        Try
            For Each prop As System.Reflection.PropertyInfo In Me.[GetType]().GetProperties()
                If prop.CanRead Then
                    ' The target property is looked up by name on the target's runtime type, so a
                    ' target of another IPosFieldSetting class simply skips properties it lacks.
                    Dim targetProp As System.Reflection.PropertyInfo = target.[GetType]().GetProperty(prop.Name)
                    If Not targetProp Is Nothing Then
                        If targetProp.CanWrite Then
                            If targetProp.CanWrite Then
                                targetProp.SetValue(target, prop.GetValue(Me, Nothing), Nothing)
                            End If
                        End If
                    End If
                End If
            Next
        Catch
            Throw
        End Try
    End Sub

#End Region

End Class
