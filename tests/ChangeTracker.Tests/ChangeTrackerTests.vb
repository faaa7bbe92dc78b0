Imports System.ComponentModel
Imports ChangeTracker.Contracts
Imports Xunit

Public Class ChangeTrackerTests

    Public Class Tracked
        Implements INotifyPropertyChanging
        Public Event PropertyChanging As PropertyChangingEventHandler Implements INotifyPropertyChanging.PropertyChanging
        Private _name As String = "a"
        Public Property Name As String
            Get
                Return _name
            End Get
            Set(value As String)
                RaiseEvent PropertyChanging(Me, New PropertyChangingEventArgs("Name"))
                _name = value
            End Set
        End Property
    End Class

    <Fact>
    Public Sub TrackedChangeIsUndoneAndRolledBack()
        Dim o As New Tracked
        Dim t As IChangeTracker = New Global.ChangeTracker.ChangeTracker(o)
        t.BeginEdit()
        o.Name = "b"
        o.Name = "c"
        Assert.True(t.IsChanged)
        Assert.True(t.Undo())
        Assert.Equal("b", o.Name)
        Assert.True(t.Redo())
        Assert.Equal("c", o.Name)
        t.RollbackChanges()
        Assert.Equal("a", o.Name)
        Assert.False(t.IsChanged)
        Assert.False(t.Undo())
    End Sub

    <Fact>
    Public Sub OnlyChangesBetweenBeginEditAndAcceptAreUndone()
        Dim o As New Tracked
        Dim t As IChangeTracker = New Global.ChangeTracker.ChangeTracker(o)
        o.Name = "x"
        t.BeginEdit()
        Assert.False(t.Undo())
        o.Name = "y"
        t.AcceptChanges()
        Assert.False(t.IsChanged)
        Assert.False(t.Undo())
        Assert.Equal("y", o.Name)
    End Sub

    <Fact>
    Public Sub AChangeAfterAnUndoIsUndoneToTheValueBeforeIt()
        Dim o As New Tracked
        Dim t As IChangeTracker = New Global.ChangeTracker.ChangeTracker(o)
        t.BeginEdit()
        o.Name = "b"
        o.Name = "c"
        Assert.True(t.Undo())
        o.Name = "d"
        Assert.True(t.Undo())
        Assert.Equal("b", o.Name)
    End Sub

End Class
