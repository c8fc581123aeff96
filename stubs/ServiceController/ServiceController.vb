' Stand-in for the Windows service manager, reached through System.ServiceProcess.ServiceController,
' which Mono leaves unimplemented. It holds only what STR_Ctl calls. A service name means the
' program that its installer registers, as installutil would: the .exe in the calling program's
' folder whose RunInstaller class holds a ServiceInstaller with that ServiceName. Start runs that
' program under mono-service with a lock file in the temp folder; the service is Running while the
' lock file names a live process, and Stop sends that process SIGTERM (mono-service then runs
' OnStop and removes the lock file).
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection

Namespace Global.System.ServiceProcess

    Public Enum ServiceControllerStatus
        Stopped = 1
        StopPending = 3
        Running = 4
        Paused = 7
    End Enum

    Public Class ServiceController

        Private ReadOnly _Nom As String 'Nombre del servicio
        Private ReadOnly _ArchLck As String 'Archivo de bloqueo de mono-service
        Private _Prg As String 'Programa que registra el servicio
        Private _St As ServiceControllerStatus? 'Estado leído en el último Refresh

        Public Sub New(ByVal Nom As String)
            _Nom = Nom
            _ArchLck = Path.Combine(Path.GetTempPath(), Nom.Replace(" ", "_") & ".lock")
        End Sub

        Public ReadOnly Property Status As ServiceControllerStatus
            Get
                If Not _St.HasValue Then Refresh()
                Return _St.Value
            End Get
        End Property

        Public Sub Refresh()
            Prg_Bsc()
            _St = If(Pid() = 0, ServiceControllerStatus.Stopped, ServiceControllerStatus.Running)
        End Sub

        Public Sub Start()
            Dim Prg As String = Prg_Bsc()
            Dim Ini As New ProcessStartInfo("mono-service", String.Format("-l:{0} {1}", _ArchLck, Path.GetFileName(Prg)))
            Ini.WorkingDirectory = Path.GetDirectoryName(Prg)
            Ini.UseShellExecute = False
            Process.Start(Ini).WaitForExit()
        End Sub

        Public Sub [Stop]()
            Dim Id As Integer = Pid()
            If Id = 0 Then Throw New InvalidOperationException(String.Format("Cannot stop {0} service: it is not running.", _Nom))
            Process.Start("kill", Id.ToString()).WaitForExit()
        End Sub

        'El proceso vivo que nombra el archivo de bloqueo, o 0
        Private Function Pid() As Integer
            Try
                Dim Id As Integer = Integer.Parse(File.ReadAllText(_ArchLck).Trim())
                Process.GetProcessById(Id).Dispose()
                Return Id
            Catch ex As Exception
                Return 0
            End Try
        End Function

        'El .exe de la carpeta del programa cuyo instalador registra el servicio
        Private Function Prg_Bsc() As String
            If _Prg IsNot Nothing Then Return _Prg
            For Each Exe As String In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.exe")
                Try
                    For Each T As Type In Assembly.LoadFrom(Exe).GetTypes()
                        Dim RI As RunInstallerAttribute = Attribute.GetCustomAttribute(T, GetType(RunInstallerAttribute))
                        If RI Is Nothing OrElse Not RI.RunInstaller Then Continue For
                        For Each Ins As Object In Activator.CreateInstance(T).Installers
                            If TypeName(Ins) = "ServiceInstaller" AndAlso Ins.ServiceName = _Nom Then
                                _Prg = Exe
                                Return _Prg
                            End If
                        Next
                    Next
                Catch ex As Exception
                    'Un archivo que no se carga no registra nada
                End Try
            Next
            Throw New InvalidOperationException(String.Format("Service {0} was not found on computer '.'.", _Nom))
        End Function
    End Class
End Namespace
