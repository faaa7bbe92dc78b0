Imports System
Imports System.Configuration.Install

''' <summary>
''' RunInstaller(True) lets the install tool find this class and register the service.
''' </summary>
<System.ComponentModel.RunInstaller(True)>
Public NotInheritable Class ProjectInstaller
    Inherits System.Configuration.Install.Installer

    ''' <summary>
    ''' The constructor builds both installers and adds them to Installers, so installing registers
    ''' one service that runs as LocalSystem and starts automatically.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' The Nothing check lets Dispose run even when no components container was ever
            ' created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Running this in Finally means base cleanup still happens if disposing components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub
    ''' <summary>
    ''' This installer sets the account the service process runs under.
    ''' </summary>
    Friend WithEvents ServiceProcessInstaller1 As System.ServiceProcess.ServiceProcessInstaller
    ''' <summary>
    ''' This service name is the one the ServiceController in Service looks up, so both must match.
    ''' </summary>
    Friend WithEvents ServiceInstaller1 As System.ServiceProcess.ServiceInstaller

#Region "Component Designer generated code"

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.ServiceProcessInstaller1 = New System.ServiceProcess.ServiceProcessInstaller
        Me.ServiceInstaller1 = New System.ServiceProcess.ServiceInstaller
        '
        'ServiceProcessInstaller1
        '
        Me.ServiceProcessInstaller1.Account = System.ServiceProcess.ServiceAccount.LocalSystem
        Me.ServiceProcessInstaller1.Password = Nothing
        Me.ServiceProcessInstaller1.Username = Nothing
        '
        'ServiceInstaller1
        '
        Me.ServiceInstaller1.DisplayName = "Dataflow Universal Client Service"
        Me.ServiceInstaller1.ServiceName = "Dataflow Universal Client Service"
        Me.ServiceInstaller1.StartType = System.ServiceProcess.ServiceStartMode.Automatic
        '
        'ProjectInstaller
        '
        Me.Installers.AddRange(New System.Configuration.Install.Installer() {Me.ServiceProcessInstaller1, Me.ServiceInstaller1})

    End Sub

#End Region

End Class
