Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.IO
Imports System.ServiceProcess

<RunInstaller(True)> Public Class ProjectInstaller
    Inherits System.Configuration.Install.Installer

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents GE_STR_ProcessInstaller As System.ServiceProcess.ServiceProcessInstaller
    Friend WithEvents GE_STR_Installer As System.ServiceProcess.ServiceInstaller

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.GE_STR_ProcessInstaller = New System.ServiceProcess.ServiceProcessInstaller()
        Me.GE_STR_Installer = New System.ServiceProcess.ServiceInstaller()
        '
        'GE_STR_ProcessInstaller
        '
        Me.GE_STR_ProcessInstaller.Account = System.ServiceProcess.ServiceAccount.LocalService
        Me.GE_STR_ProcessInstaller.Password = Nothing
        Me.GE_STR_ProcessInstaller.Username = Nothing
        '
        'GE_STR_Installer
        '
        Me.GE_STR_Installer.Description = "Servicio de Transporte RIC"
        Me.GE_STR_Installer.DisplayName = "Dalrenix Servicio de Transporte RIC"
        Me.GE_STR_Installer.ServiceName = "STR RIC"
        Me.GE_STR_Installer.StartType = System.ServiceProcess.ServiceStartMode.Automatic
        '
        'ProjectInstaller
        '
        Me.Installers.AddRange(New System.Configuration.Install.Installer() {Me.GE_STR_ProcessInstaller, Me.GE_STR_Installer})

    End Sub

    ''' <summary>
    ''' Raised when the service installer finishes, so the service is already registered.
    ''' </summary>
    Private Sub GE_STR_Installer_AfterInstall(ByVal sender As System.Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles GE_STR_Installer.AfterInstall
        ' Empty beforehand so the error text has a value even if building the path throws.
        Dim s_MiPrg As String = ""
        ' Any failure is only shown in a message box and swallowed, so installation does not roll
        ' back.
        Try
            Dim s_DirectorioSistema As String = Path.Combine(My.Computer.FileSystem.SpecialDirectories.ProgramFiles, "Dalrenix Informatica\STR_Svc")
            s_MiPrg = Path.Combine(s_DirectorioSistema, "STR_Ctl.exe")
            Process.Start(s_MiPrg)
        Catch ex As Exception
            MsgBox(String.Format("No se pudo iniciar {0}." & vbNewLine & "Error: {1}", s_MiPrg, ex.Message), MsgBoxStyle.Critical)
        End Try
    End Sub
End Class
