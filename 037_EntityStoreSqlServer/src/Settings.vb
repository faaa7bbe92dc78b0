' An entity class for rows of dbo.Settings, each identified by a database-generated ID and
' carrying partition, key and value text columns. Each setter compares the old and new values and,
' only when they differ, raises PropertyChanging before the write and PropertyChanged after it.
' These notifications let the owning data context's change tracker notice edits.
Imports System.Data.Linq.Mapping
Imports System.ComponentModel

<Global.System.Data.Linq.Mapping.TableAttribute(Name:="dbo.Settings")>  _
Public Class Settings
	Implements Global.System.ComponentModel.INotifyPropertyChanging, Global.System.ComponentModel.INotifyPropertyChanged
	
	''' <summary>
	''' A single shared argument object with an empty property name is reused for every changing
	''' notification, so listeners cannot tell which property is about to change.
	''' </summary>
	Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)
	
	Private _ID As Long
	
	Private _Partition As String
	
	Private _Key As String
	
	Private _Value As String
	
	Public Sub New()
		MyBase.New
	End Sub
	
	''' <summary>
	''' This is an identity column: the database assigns the value, and AutoSync.OnInsert copies it
	''' back into _ID after an insert is submitted.
	''' </summary>
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_ID", AutoSync:=Global.System.Data.Linq.Mapping.AutoSync.OnInsert, DbType:="BigInt NOT NULL IDENTITY", IsPrimaryKey:=true, IsDbGenerated:=true)>  _
	Public Property ID() As Long
		Get
			Return Me._ID
		End Get
		Set
			' Assigning the current value raises no events, so the entity is not recorded as
			' changed.
			If ((Me._ID = value)  _
						= false) Then
				Me.SendPropertyChanging
				Me._ID = value
				Me.SendPropertyChanged("ID")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(CanBeNull:=false, DbType:="VarChar(128) NOT NULL", Storage:="_Partition")>  _
	Public Property Partition() As String
		Get
			Return Me._Partition
		End Get
		Set
			' String.Equals compares ordinally and case-sensitively, so changing only letter case
			' counts as a change, and Nothing equals only Nothing.
			If (String.Equals(Me._Partition, value) = false) Then
				Me.SendPropertyChanging
				Me._Partition = value
				Me.SendPropertyChanged("Partition")
			End If
		End Set
	End Property
	
	''' <summary>
	''' The column name is bracketed because KEY is a reserved word in SQL Server.
	''' </summary>
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Name:="[Key]", CanBeNull:=false, DbType:="NVarChar(128) NOT NULL", Storage:="_Key")>  _
	Public Property Key() As String
		Get
			Return Me._Key
		End Get
		Set
			If (String.Equals(Me._Key, value) = false) Then
				Me.SendPropertyChanging
				Me._Key = value
				Me.SendPropertyChanged("Key")
			End If
		End Set
	End Property
	
	''' <summary>
	''' Unlike Key, this column is non-Unicode, and it is the only one of the three text columns
	''' that may be NULL.
	''' </summary>
	<Global.System.Data.Linq.Mapping.ColumnAttribute(DbType:="VarChar(MAX)", Storage:="_Value")>  _
	Public Property Value() As String
		Get
			Return Me._Value
		End Get
		Set
			If (String.Equals(Me._Value, value) = false) Then
				Me.SendPropertyChanging
				Me._Value = value
				Me.SendPropertyChanged("Value")
			End If
		End Set
	End Property
	
	Public Event PropertyChanging As Global.System.ComponentModel.PropertyChangingEventHandler Implements Global.System.ComponentModel.INotifyPropertyChanging.PropertyChanging
	
	Public Event PropertyChanged As Global.System.ComponentModel.PropertyChangedEventHandler Implements Global.System.ComponentModel.INotifyPropertyChanged.PropertyChanged
	
	Protected Overridable Sub SendPropertyChanging()
		' The check on the backing delegate skips raising the event when nothing has subscribed.
		If (Not (Me.PropertyChangingEvent) Is Nothing) Then
			RaiseEvent PropertyChanging(Me, Settings.emptyChangingEventArgs)
		End If
	End Sub
	
	Protected Overridable Sub SendPropertyChanged(ByVal propertyName As [String])
		If (Not (Me.PropertyChangedEvent) Is Nothing) Then
			RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
		End If
	End Sub
End Class
