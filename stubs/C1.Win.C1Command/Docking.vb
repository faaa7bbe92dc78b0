' Stand-in for the ComponentOne docking controls (C1.Win.C1Command: C1CommandDock, C1DockingTab,
' C1DockingTabPage): a docked panel holding a WinForms TabControl of closable pages. Floating and
' auto-hiding are kept as flags only. Called members only.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace C1.Win.C1Command

    Public Enum VisualStyle
        Custom = 0
        System = 1
        Office2007Blue = 2
        Office2007Black = 3
        Office2007Silver = 4
        Office2010Blue = 5
        Office2010Black = 6
        Office2010Silver = 7
        Windows7 = 8
    End Enum

    Public Enum DockingStyle
        [Default] = 0
        Sliding = 1
        Classic = 2
    End Enum

    Public Enum FloatHide
        Never = 0
        Always = 1
    End Enum

    Public Enum TabSizeModeEnum
        Normal = 0
        Fit = 1
        FillToEnd = 2
    End Enum

    Public Enum TabStyleEnum
        Classic = 0
        Rounded = 1
        Sloping = 2
        Office2003 = 3
        WindowsXP = 4
        Office2007 = 5
        Office2010 = 6
        [Default] = 7
    End Enum

    Public Enum CloseBoxPositionEnum
        [Default] = 0
        AllPages = 1
        ActivePage = 2
    End Enum

    ''' <summary>Arguments of a page's closing that can be cancelled.</summary>
    Public Class TabPageCancelEventArgs
        Inherits CancelEventArgs

        Public Sub New(page As C1DockingTabPage)
            Me.TabPage = page
        End Sub

        Public ReadOnly Property TabPage As C1DockingTabPage
    End Class

    ''' <summary>A panel docked at a form's edge that holds docking tabs.</summary>
    Public Class C1CommandDock
        Inherits Panel
        Implements ISupportInitialize

        Public Property DockingStyle As DockingStyle
        Public Property FloatHide As FloatHide
        Public Property Id As Integer
        Public Property AllowFloat As Boolean = True
        Public Property AutoDockBottom As Boolean

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>A page of a docking tab; Close on its tab raises Closing and Closed.</summary>
    Public Class C1DockingTabPage
        Inherits TabPage

        Public Event Closing As CancelEventHandler
        Public Event Closed As EventHandler

        Public Sub New()
        End Sub

        Public Sub New(text As String)
            MyBase.New(text)
        End Sub


        Friend Function RaiseClosing() As Boolean
            Dim e As New CancelEventArgs()
            RaiseEvent Closing(Me, e)
            Return Not e.Cancel
        End Function

        Friend Sub RaiseClosed()
            RaiseEvent Closed(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>A tab control of docking pages.</summary>
    Public Class C1DockingTab
        Inherits TabControl
        Implements ISupportInitialize

        Private m_AutoHiding As Boolean
        Private m_Floating As Boolean

        Public Event SelectedTabChanged As EventHandler
        Public Event FloatingChanged As EventHandler
        Public Event AutoHidingChanged As EventHandler
        Public Event TabPageClosing As EventHandler(Of TabPageCancelEventArgs)
        Public Event TabPageClosed As EventHandler

        Public Sub New()
            Dock = DockStyle.Fill
        End Sub

        Public Property BorderStyle As BorderStyle
        Public Property CanAutoHide As Boolean
        Public Property CanCloseTabs As Boolean
        Public Property CanMoveTabs As Boolean
        Public Property ShowCaption As Boolean
        Public Property ShowTabs As Boolean = True
        Public Property ShowSingleTab As Boolean = True
        Public Property Animate As Boolean
        Public Property CloseBox As CloseBoxPositionEnum
        Public Property TabSizeMode As TabSizeModeEnum
        Public Property TabStyle As TabStyleEnum
        Public Property VisualStyle As VisualStyle
        Public Property VisualStyleBase As VisualStyle

        Public Property AutoHiding As Boolean
            Get
                Return m_AutoHiding
            End Get
            Set(value As Boolean)
                If m_AutoHiding = value Then Return
                m_AutoHiding = value
                RaiseEvent AutoHidingChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property Floating As Boolean
            Get
                Return m_Floating
            End Get
            Set(value As Boolean)
                If m_Floating = value Then Return
                m_Floating = value
                RaiseEvent FloatingChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public Shadows Property SelectedTab As C1DockingTabPage
            Get
                Return TryCast(MyBase.SelectedTab, C1DockingTabPage)
            End Get
            Set(value As C1DockingTabPage)
                MyBase.SelectedTab = value
            End Set
        End Property

        Protected Overrides Sub OnSelectedIndexChanged(e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            RaiseEvent SelectedTabChanged(Me, e)
        End Sub

        ''' <summary>Closes a page as the user's click on its close box does: Closing may cancel it.</summary>
        Public Sub Close(page As TabPage)
            If page Is Nothing OrElse Not TabPages.Contains(page) Then Return
            Dim e As New TabPageCancelEventArgs(TryCast(page, C1DockingTabPage))
            RaiseEvent TabPageClosing(Me, e)
            If e.Cancel Then Return
            Dim dp = TryCast(page, C1DockingTabPage)
            If dp IsNot Nothing AndAlso Not dp.RaiseClosing() Then Return
            TabPages.Remove(page)
            If dp IsNot Nothing Then dp.RaiseClosed()
            RaiseEvent TabPageClosed(Me, EventArgs.Empty)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
