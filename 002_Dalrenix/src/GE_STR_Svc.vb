Imports System.ServiceProcess
Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.Text
Imports System.IO
Imports System.Net
Imports System.Timers
Imports Ionic.Zip
Imports System.Xml
Imports GE_STR_Cls.Xml


''' <summary>
''' Runs as a Windows service that takes files dropped into an OUT folder under a configured base
''' folder, zips them in a TMP folder, uploads the zip to a server handler and, on success, deletes
''' the zipped files, moves the zip to BAK and asks the server to unpack it. The constructor loads
''' the configuration, or fetches it from a remote XML document, creates the folders and watcher,
''' and starts the heartbeat and pending-retry timers. OnStart arms the watcher and a one-shot timer
''' that later starts an hourly timer. The watcher, the first-run and hourly timers and OnContinue
''' all call Env_Pro, guarded by the shared flags _SkpArchCmb and _EsEnv. The asynchronous upload
''' completion releases that guard and turns watching back on, while a ten-minute timer resends zips
''' still waiting in TMP.
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class GE_STR_Svc
    Inherits System.ServiceProcess.ServiceBase

    'UserService reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The base Dispose runs in Finally, so the service base is released even if disposing
            ' the component container throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ' Punto de entrada principal del proceso
    <MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ' This process hosts a single service, and Run blocks while it dispatches start, stop,
        ' pause and continue requests to the overrides below.
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New GE_STR_Svc}

        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    ' Requerido por el Diseñador de componentes
    Private components As System.ComponentModel.IContainer

    ' NOTA: el Diseñador de componentes necesita el siguiente procedimiento
    ' Se puede modificar usando el Diseñador de componentes.  
    ' No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.EvntLog = New System.Diagnostics.EventLog()
        CType(Me.EvntLog, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'GE_STR_Svc
        '
        Me.ServiceName = "GE_STR_Svc"
        Me.CanPauseAndContinue = True
        CType(Me.EvntLog, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    ''' <summary>
    ''' Msg_Log writes through the inherited EventLog property, which the constructor configures,
    ''' not through this field.
    ''' </summary>
    Friend WithEvents EvntLog As System.Diagnostics.EventLog

    '#Region "Enumerados"
    Public Enum wenRC_TipEvn_Enum As Integer
        ''' <summary>
        ''' Env_Msg sends these values as integers in its TipEvnRc query parameter; this class only
        ''' ever sends Fte_Ntf.
        ''' </summary>
        ArchRc_Pro = 1000
        ArchRc_Rcz = 1100
        Fte_Ntf = 2000
        Fte_Env = 2100
        PstTrn = 3000
        RegRc_Rcz = 5000
    End Enum
    '#End Region

    '#Region "Variables"
    Private Const _F_BAK As String = "BAK"
    ''' <summary>
    ''' These subfolder names are combined with the base folder: files arrive in OUT, are staged and
    ''' zipped in TMP, and sent zips are kept in BAK.
    ''' </summary>
    Private Const _F_OUT As String = "OUT"
    Private Const _F_TMP As String = "TMP"
    ''' <summary>
    ''' This mask matches every file and is used both by the watcher and by the folder scans in
    ''' Env_Pro.
    ''' </summary>
    Private Const _FLT As String = "*.*"

    Private _CfgRc As GERc_Cfg
    ''' <summary>
    ''' True while ArchsTMP_Env or Env_Pro is running; the watcher handlers drop their events while
    ''' it is set.
    ''' </summary>
    Private _EsEnv As Boolean = False
    Private _FldrBas As String
    Private _FldrBak As String
    Private _FldrOut As String
    Private _FldrTmp As String
    Private _FSW As FileSystemWatcher
    Private _IDFte As String
    ''' <summary>
    ''' Holds the full paths of the files in the current zip. Env_Pro fills it and the upload
    ''' completion deletes them, so each new pass replaces the previous list.
    ''' </summary>
    Private _LstArch As List(Of String)
    ''' <summary>
    ''' Heartbeat period in milliseconds, derived from the configured minutes.
    ''' </summary>
    Private _MinTmrInterval As Integer
    Private _PrmVezChk As Boolean = False
    Private _NomArchCFG As String
    ''' <summary>
    ''' Names the zip being uploaded. Env_Pro stores only the file name, ArchsTMP_Env stores the
    ''' full path, and the completion handler joins it with the TMP folder.
    ''' </summary>
    Private _NomArchZipAct As String
    Private _NomFldrApp As String
    ''' <summary>
    ''' Claim flag for a send pass. It is set before Env_Pro or ArchsTMP_Env sends and cleared when
    ''' nothing is found, on error, or when the upload completes; watcher events and timers that
    ''' arrive meanwhile are skipped.
    ''' </summary>
    Private _SkpArchCmb As Boolean = False


    ''' <summary>
    ''' System.Timers.Timer raises Elapsed on thread-pool threads, so these handlers can run at the
    ''' same time as watcher events and as each other.
    ''' </summary>
    Private WithEvents _TmrChkEnv As Timers.Timer = New Timers.Timer()
    Private WithEvents _TmrHro As Timers.Timer = New Timers.Timer()
    Private WithEvents _TmrNtf As Timers.Timer = New Timers.Timer()
    Private WithEvents _TmrEsPrm As Timers.Timer = New Timers.Timer()
    ''' <summary>
    ''' Handler names such as Handler.ashx are appended directly to this base address, so it must
    ''' end with a separator.
    ''' </summary>
    Private _URLSrv As String

    '#End Region

    '-------------------- Variables Comienzo -------------------
    Public Sub New()
        Dim Ierr As Exception = Nothing
        InitializeComponent()

        ' Mirar si en el EVENTLOG "GE_STR_SvcLog" existen 
        If Not System.Diagnostics.EventLog.SourceExists("GE_STR_Svc") Then
            ' Registers the source under its own log the first time; later constructions reuse it.
            System.Diagnostics.EventLog.CreateEventSource( _
                "GE_STR_Svc", "GE_STR_SvcLog")
        End If

        ' Setear nombre origen del mensaje
        EventLog.Source = "GE_STR_Svc"
        ' Set on the inherited EventLog that Msg_Log writes to, so every entry lands in this
        ' custom log.
        EventLog.Log = "GE_STR_SvcLog"

        Try
            ' The configuration file lives in a fixed subfolder of Program Files, and the base
            ' folder, server and interval all come from it.
            _NomFldrApp = System.IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.ProgramFiles, "Dalrenix Informatica\STR_Svc")
            ' Configuracion y parametros iniciales
            _NomArchCFG = Path.Combine(_NomFldrApp, "Cfg.xml")

            Msg_Log(String.Format("Intentando cargar archivo {0}", _NomArchCFG), EventLogEntryType.Information)
            ' An IDFte of Nothing is taken to mean there is no usable local configuration.
            _CfgRc = Cfg_Crg(_NomArchCFG)
            If _CfgRc.IDFte Is Nothing Then
                Msg_Log(String.Format("No se pudo cargar o no existe el archivo de configuración ({0})", _NomArchCFG), EventLogEntryType.Information)
                ' Falls back to the remote configuration, and saves it to disk only when an ID
                ' results, so the next start can load it locally.
                Cfg_Bsc(_IDFte, _CfgRc, Ierr, True)
                If String.IsNullOrEmpty(_IDFte) Then
                    Msg_Log("No se encontro ID para la fuente", EventLogEntryType.Information)
                    ' Leaving here skips the timer, folder and watcher setup, so _FSW stays
                    ' Nothing and OnStart refuses to start.
                    Exit Sub
                Else
                    _CfgRc.Sz(_NomArchCFG)
                End If
            End If

            _IDFte = _CfgRc.IDFte
            _URLSrv = _CfgRc.URLSvr
            _FldrBas = _CfgRc.FldrBas
            ' A MinTmrItv of 25 gives 25 × 60000 = 1,500,000 ms. Values above 35,791 overflow
            ' Integer, and zero or negative values make the Interval assignment throw. Either way
            ' the Catch logs the error and the rest of the setup, including the watcher, is
            ' skipped.
            _MinTmrInterval = _CfgRc.MinTmrItv * 60000

            ' Configuraciones de Timers
            _TmrNtf.Interval = _MinTmrInterval
            ' _TmrNtf and _TmrChkEnv run from construction on, before OnStart is called.
            _TmrNtf.Enabled = True
            _TmrNtf.Start()

            ' 600,000 ms is ten minutes.
            _TmrChkEnv.Interval = 600000
            _TmrChkEnv.Enabled = True
            _TmrChkEnv.Start()

            ' 3,600,000 ms is one hour; this timer stays disabled until the first-run timer fires.
            _TmrHro.Interval = 3600000
            _TmrHro.Enabled = False

            ' 60,000 ms is one minute; this timer is enabled only in OnStart.
            _TmrEsPrm.Interval = 60000
            _TmrEsPrm.Enabled = False

            ' Crear directorios de trabajo
            _FldrBak = Fldr_Chk(System.IO.Path.Combine(_FldrBas, _F_BAK), Ierr)
            ' Each call creates the folder if it is missing; a failure leaves an empty path and
            ' sets Ierr.
            _FldrOut = Fldr_Chk(System.IO.Path.Combine(_FldrBas, _F_OUT), Ierr)
            _FldrTmp = Fldr_Chk(System.IO.Path.Combine(_FldrBas, _F_TMP), Ierr)

            ' Instalar FileSystemWatcher para monitoreo de carpeta de salida
            _FSW = New FileSystemWatcher
            _FSW.Path = _FldrOut
            ' Watches name, directory-name and attribute changes, not plain content writes.
            _FSW.NotifyFilter = IO.NotifyFilters.FileName Or IO.NotifyFilters.DirectoryName Or IO.NotifyFilters.Attributes
            _FSW.Filter = _FLT
            Msg_Log(String.Format("Configurado monitoreo para el filtro {0}", _FldrOut), EventLogEntryType.Information)

            ' Changed, Created and Deleted share one handler, which starts a pass only for Changed
            ' and Created.
            AddHandler _FSW.Changed, AddressOf FW_ArchCmb
            AddHandler _FSW.Created, AddressOf FW_ArchCmb
            AddHandler _FSW.Deleted, AddressOf FW_ArchCmb
            ' Renames go to a handler that does nothing.
            AddHandler _FSW.Renamed, AddressOf FW_ArchRenom

            Msg_Log(String.Format("Iniciando monitoreo de {0}", _FldrOut), EventLogEntryType.Information)

        Catch ex As Exception
            ' Failures here are only logged. OnStart later decides from _FSW whether the service
            ' may run.
            Msg_Log(ex.Message, EventLogEntryType.Error, "GE_STR_Svc - New")
        End Try
    End Sub
    '--------------------- Variables Fin -------------------

    '-------------------- Eventos Principales del Servicio -------------------
    Protected Overrides Sub OnStart(ByVal args() As String)
        Dim Fechafin As Date
        Dim FechaIni As Date = Date.Now
        Dim Ierr As Exception = Nothing

        ' Configuracion y parametros iniciales
        Msg_Log(String.Format("Intentado cargar configuración desde {0}", _NomArchCFG), EventLogEntryType.Information, "OnStart")
        Cfg_Crg(_NomArchCFG)
        ' An empty ID in the configuration triggers another remote lookup.
        If String.IsNullOrEmpty(_CfgRc.IDFte) = True Then
            Msg_Log(String.Format("Buscando configuración para el ID:{0}", _CfgRc.IDFte), EventLogEntryType.Information, "OnStart")
            Cfg_Bsc(_IDFte, _CfgRc, Ierr, True)
        End If
        ' A missing watcher means the constructor stopped early, either for lack of an ID or
        ' because of a setup exception, so startup is treated as an error.
        If Ierr Is Nothing AndAlso _FSW Is Nothing Then Ierr = New Exception("No se encontro ID para la fuente")

        If Ierr Is Nothing Then
            Msg_Log(String.Format("STR Servicio Iniciado. " & vbCrLf & "Parámetros: {0}, {1}, {2}, {3} ", _IDFte, _FldrBas, _MinTmrInterval, _URLSrv), EventLogEntryType.Information, "OnStart")

            ' Watching begins only here, once configuration has been confirmed.
            _FSW.EnableRaisingEvents = True

            Fechafin = Date.Now
            ' Only the Seconds and Milliseconds parts are logged, so 1.25 s reads "01s 250ms" and
            ' any whole minutes are dropped.
            With Fechafin.Subtract(FechaIni)
                Msg_Log(String.Format("Servicio iniciado en: {0:00}s {1:00}ms", .Seconds, .Milliseconds), EventLogEntryType.Information, "OnStart")
            End With

            ' Fires once, a minute from now, to send whatever built up in OUT while the service
            ' was down.
            _TmrEsPrm.Enabled = True
            _TmrEsPrm.Start()
        Else
            Msg_Log(String.Format("Problema iniciando el servicio: {0} ", Ierr.Message), EventLogEntryType.Information, "OnStart")
            ' Stopping from inside OnStart happens only after the reason has been logged.
            Me.Stop()
        End If
    End Sub

    Protected Overrides Sub OnStop()
        ' Guards against a watcher that the constructor never created.
        If _FSW IsNot Nothing Then _FSW.EnableRaisingEvents = False
        Msg_Log("STR Servicio Detenido", EventLogEntryType.Information, "OnStop")
    End Sub

    Protected Overrides Sub OnPause()
        MyBase.OnPause()
        ' Pausing only silences the watcher; the timers keep running and can still start passes.
        _FSW.EnableRaisingEvents = False
        Msg_Log("STR Servicio Pausa", EventLogEntryType.Information, "OnPause")
    End Sub

    Protected Overrides Sub OnContinue()
        MyBase.OnContinue()
        ' leiendo de nuevo el archivo de configuracion en caso de que haya sido cambiado
        Cfg_Crg(_NomArchCFG)
        _FSW.EnableRaisingEvents = True

        Msg_Log("STR Servicio Continuando", EventLogEntryType.Information, "OnContinue")
        ' Skips the pass if another one holds the claim; otherwise it claims the pass before
        ' calling Env_Pro, the same handshake the timers use.
        If _SkpArchCmb = True Then Exit Sub
        _SkpArchCmb = True
        Env_Pro()
    End Sub

    Private Sub SvcProInst_AfterInstall(ByVal sender As System.Object, ByVal e As System.Configuration.Install.InstallEventArgs)
        ' Starts the installed service right after installation, and Using disposes the controller
        ' once the start request is sent.
        Using ServiceController As ServiceController = New ServiceController("GE_STR_Svc")
            ServiceController.Start()
        End Using
    End Sub

    '-------------------- Eventos Principales del Servicio Fin -------------------

    '--------------------- Funciones Internas de Manejo de Archivos Correspondientes a la Fuente. -------------------
    Private Sub Archs_Brr(ByVal NomArchs() As String)
        ' Each path is tried on its own: a missing file is ignored silently, any other error is
        ' logged, and the loop continues, so one locked file does not stop the rest from being
        ' deleted.
        For Indice As Integer = 0 To NomArchs.Length - 1
            Try
                My.Computer.FileSystem.DeleteFile(NomArchs(Indice))
            Catch ex As IO.FileNotFoundException
            Catch ex As Exception
                Msg_Log(ex.Message, EventLogEntryType.Error, "Archs_Brr")
            End Try
        Next
    End Sub


    Private Sub Arch_Env(ByVal NomArch As String)
        ' The client is disposed in WebClt_UploadFileCompleted, not here, because the upload
        ' finishes after this method returns.
        Dim AppClt As New WebClient
        Dim UriRes As New Uri(_URLSrv & "Handler.ashx")

        Msg_Log(String.Format("Enviando {0} a {1}.", NomArch, UriRes.AbsoluteUri), EventLogEntryType.Information, "Arch_Env")

        ' Progress events log percentages, and the completion event does the cleanup and releases
        ' the send claim.
        AddHandler AppClt.UploadProgressChanged, AddressOf WebClt_UploadProgressChanged
        AddHandler AppClt.UploadFileCompleted, AddressOf WebClt_UploadFileCompleted
        ' Authenticates with the Windows identity the service runs under.
        AppClt.UseDefaultCredentials = True
        ' Returns at once; the file is posted as multipart form data, and the outcome arrives in
        ' WebClt_UploadFileCompleted.
        AppClt.UploadFileAsync(UriRes, "POST", NomArch)
    End Sub

    Private Sub Arch_Mov(ByVal Arch As String, ByVal FldrDst As String)
        Dim NomArchSinDir As String
        Dim NomArchDst As String

        ' Keeps only the file name, so the file lands directly in the destination folder and
        ' overwrites any file there with the same name.
        NomArchSinDir = My.Computer.FileSystem.GetName(Arch)
        NomArchDst = My.Computer.FileSystem.CombinePath(FldrDst, NomArchSinDir)
        ' A source that no longer exists is skipped without error.
        If System.IO.File.Exists(Arch) = True Then
            Try
                My.Computer.FileSystem.MoveFile(Arch, NomArchDst, True)
            Catch ex As Exception
                Try
                    Msg_Log("No se pudo mover los archivos, intentando copiar", EventLogEntryType.Warning, "Arch_Mov")
                    ' Falls back to a copy with overwrite, which leaves the source in place.
                    My.Computer.FileSystem.CopyFile(Arch, NomArchDst, True)
                Catch ex2 As Exception
                    ' If the copy also fails, the original move error is rethrown.
                    Throw ex
                End Try
            End Try
        End If
    End Sub


    Private Sub ArchsTMP_Env()
        Dim ArchLstZip As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
        Dim Ierr As System.Exception = Nothing
        Dim FldrTMP_Lcl As String
        Dim ArchPen As String
        ' Does nothing while another pass holds the claim.
        If _SkpArchCmb = True Then Exit Sub
        ' obtener los archivos .TMP de la carpeta _FldrTmp
        Try

            Msg_Log("-- Verificando archivos sin enviar --", EventLogEntryType.Information, "ArchsTMP_Env")
            ' Marks a send as in progress, so watcher events are ignored meanwhile.
            _EsEnv = True

            FldrTMP_Lcl = Fldr_Chk(IO.Path.Combine(_FldrBas, _F_TMP), Ierr)
            If Ierr IsNot Nothing Then
                Msg_Log(Ierr.Message, EventLogEntryType.Error, "ArchsTMP_Env")
            End If

            ' Si existen acentos y caracteres especiales no los toma
            ArchLstZip = My.Computer.FileSystem.GetFiles(FldrTMP_Lcl,
                FileIO.SearchOption.SearchTopLevelOnly, "*.zip")

            ' With no pending zips it leaves without touching the claim; Finally still clears
            ' _EsEnv.
            If ArchLstZip.Count = 0 Then
                Exit Sub
            End If

            Msg_Log(String.Format("Archivos pendientes: {0}", String.Join(", ", ArchLstZip)), EventLogEntryType.Information)
            ' Claims the whole batch, so watcher events and the other timers stay out while the
            ' zips are sent.
            _SkpArchCmb = True
            For Each ArchPen In ArchLstZip
                ' The completion handler reads this field, so it always names the zip sent most
                ' recently.
                _NomArchZipAct = ArchPen
                Msg_Log(String.Format("Intentado enviar {0}", ArchPen), EventLogEntryType.Information)
                Arch_Env(ArchPen)
                ' Blocks this timer thread for 45 seconds between uploads.
                System.Threading.Thread.Sleep(45000)
            Next
            _SkpArchCmb = False

            _FSW.EnableRaisingEvents = True
            Msg_Log(String.Format("Iniciando monitoreo de {0}", _FldrOut), EventLogEntryType.Information)
            _EsEnv = False

        Catch ex As Exception
            Msg_Log(ex.Message, EventLogEntryType.Error, "ArchsTMP_Env")
        Finally
            ' Clears the in-progress flag on every exit path, including the early return.
            _EsEnv = False
        End Try
    End Sub


    '--------------------- Funciones Internas de Manejo de Archivos Correspondientes a la Fuente. Fin -------------------

    '------------------------------- Eventos de Monitoreos de Archivos de Transmisión -------------------

    Private Sub Env_Pro()
        ' obtener lista de archivos en la carpeta OUT
        Dim ArchEnv As String
        Dim CntA As Integer = 0
        Dim FldrOutLcl As String
        Dim FldrTmpLcl As String
        Dim Ierr As Exception = Nothing
        Dim NomArch As String = ""
        Dim NomArchCompl As String = ""

        ' Stays set for the whole pass, so watcher events caused by moving files out of OUT are
        ' ignored.
        _EsEnv = True

        ' Revisar si la carpeta de salida no ha sido borrada
        FldrOutLcl = Fldr_Chk(Path.Combine(_FldrBas, _F_OUT), Ierr)
        If Ierr IsNot Nothing Then Msg_Log(Ierr.Message, EventLogEntryType.Error)

        ' Revisar si la carpeta de trabajo existe para mover los archivos
        FldrTmpLcl = Fldr_Chk(Path.Combine(_FldrBas, _F_TMP), Ierr)
        If Ierr IsNot Nothing Then Msg_Log(Ierr.Message, EventLogEntryType.Error)

        ' obtener lista de archivos a enviar, primera pasada. Crear ListaArchivos
        ' para mover los archivos a la carpeta TMP y asi poder tomar los archivos para
        ' comprimirlos.
        _LstArch = New List(Of String)

        Try
            Msg_Log(String.Format("Moviendo archivos a {0}", FldrTmpLcl), EventLogEntryType.Information)
            ' Every top-level file in OUT moves to TMP first, so files that arrive during zipping
            ' stay in OUT for the next pass.
            For Each ArchEnv In My.Computer.FileSystem.GetFiles(FldrOutLcl, FileIO.SearchOption.SearchTopLevelOnly, _FLT)
                Arch_Mov(ArchEnv, FldrTmpLcl)
            Next
        Catch ex As Exception
            ' On a move failure the pass is abandoned. The error is logged and reported to the
            ' server as a notice, and both flags are released so a later event can retry.
            Msg_Log(ex.Message, EventLogEntryType.Error, "Env_Pro")
            Env_Msg(_IDFte, wenRC_TipEvn_Enum.Fte_Ntf, String.Format("ERROR: {0}", ex.Message))
            _EsEnv = False
            _SkpArchCmb = False
            Exit Sub
        End Try

        ' Armar nombre del archivo Zip
        Msg_Log("Armando nombre archivo Zip", EventLogEntryType.Information)
        ' An ID of ABC gives ABC_Env_, then the local date and time as yyyyMMdd_HHmmss, then .zip;
        ' two passes in the same second produce the same name.
        NomArch = String.Format("{0}_Env_{1:yyyyMMdd_HHmmss}.zip", _IDFte, Now)
        NomArchCompl = System.IO.Path.Combine(FldrTmpLcl, NomArch)

        ' obtener lista de archivos a enviar, primera pasada. Crear ListaArchivos
        Msg_Log(String.Format("Preparando archivos de {0}", FldrTmpLcl), EventLogEntryType.Information)
        ' Lists every file now in TMP, including leftovers from earlier passes. The new zip is
        ' saved afterwards, so it is not part of the list.
        For Each ArchEnv In My.Computer.FileSystem.GetFiles(FldrTmpLcl, FileIO.SearchOption.SearchTopLevelOnly, _FLT)
            _LstArch.Add(ArchEnv)
            CntA += 1
        Next

        ' Releases both flags, because no upload will run to release the claim.
        If CntA = 0 Then
            Msg_Log("Nada que enviar", EventLogEntryType.Information)
            _EsEnv = False
            _SkpArchCmb = False
            Exit Sub
        End If

        Try
            ' comprimir archivos
            Msg_Log(String.Format("Comprimiendo archivos en {0}...", FldrTmpLcl), EventLogEntryType.Information)
            Using ZipArc As New ZipFile
                ' False stores every file at the zip root under its name only, without folder
                ' paths.
                ZipArc.AddFiles(_LstArch, False, "")
                ZipArc.Save(NomArchCompl)
            End Using

            ' intentar Envio
            Msg_Log(String.Format("Intentado enviar {0}", NomArch), EventLogEntryType.Information)
            ' Only the name is stored, and the completion handler rebuilds the path from _FldrTmp.
            _NomArchZipAct = NomArch
            ' On success the claim stays held until the upload completion clears it.
            Arch_Env(NomArchCompl)
        Catch ex As Exception
            Msg_Log(ex.Message, EventLogEntryType.Error, "Env_Pro")
            Env_Msg(_IDFte, wenRC_TipEvn_Enum.Fte_Ntf, String.Format("ERROR: {0}", ex.Message))
            ' Releases the claim when zipping or sending fails, since no upload completion will
            ' arrive to do it.
            _SkpArchCmb = False
        Finally
            _EsEnv = False
        End Try
    End Sub

    Private Sub FW_ArchCmb(ByVal source As Object, ByVal e As System.IO.FileSystemEventArgs)
        ' Events raised while a pass runs, including those from its own file moves, are dropped.
        If _EsEnv = True Then Exit Sub
        If _SkpArchCmb = True Then Exit Sub

        ' The pass is claimed before the wait, so events arriving during the five seconds are
        ' skipped.
        _SkpArchCmb = True

        ' Waits five seconds, so the file that raised the event can finish being written before
        ' OUT is scanned.
        System.Threading.Thread.Sleep(5000)
        Msg_Log(String.Format("Archivo cambiado {0}", e.FullPath), EventLogEntryType.Information)


        ' Debemos evitar que mientras se este procesando se llame otra vez a esta rutina
        Select Case e.ChangeType
            Case WatcherChangeTypes.Changed, IO.WatcherChangeTypes.Created
                Try
                    Msg_Log("Iniciando proceso de envio", EventLogEntryType.Information)
                    Env_Pro()
                    ' A successful Env_Pro leaves _SkpArchCmb set, and the upload completion
                    ' clears it.
                    _EsEnv = False
                Catch ex As Exception
                    Msg_Log(ex.Message, EventLogEntryType.Error, "FW_ArchCmb")
                    _SkpArchCmb = False
                    ' Error path: releases the claim and turns watching back on.
                    _FSW.EnableRaisingEvents = True
                    Msg_Log(String.Format("Iniciando monitoreo de {0}", _FldrOut), EventLogEntryType.Information)
                    _EsEnv = False
                End Try

            Case Else
                ' Deletions start no pass; they only release the claim taken above.
                _SkpArchCmb = False
        End Select

    End Sub


    Private Sub FW_ArchRenom(ByVal source As Object, ByVal e As System.IO.RenamedEventArgs)
        ' Renames never start a pass, since the handler returns either way.
        If _EsEnv = True Then Exit Sub
    End Sub
    '------------------------------- Fin Eventos de Monitoreos de Archivos de Transmisión Fin -------------------

    Private Function Fldr_Chk(ByVal Fldr As String, ByRef Ierr As Exception) As String
        ' Validar Carpeta FldrBas
        If System.IO.Directory.Exists(Fldr) Then Return Fldr

        ' Returns the path when it exists or once it has been created. If creation fails it
        ' returns "" and sets Ierr. Ierr is never cleared, so a caller that reuses one variable
        ' also sees an earlier failure.
        If Not System.IO.Directory.Exists(Fldr) Then
            Try
                System.IO.Directory.CreateDirectory(Fldr)
                Return Fldr
            Catch ex As Exception
                Ierr = ex
                Return ""
            End Try
        End If
        Return ""
    End Function

    Private Sub WebClt_DownloadStringCompleted(ByVal sender As Object, ByVal e As System.Net.DownloadStringCompletedEventArgs)
        If Not e.Error Is Nothing Then
            Msg_Log(String.Format("Error: {0}", e.Error.Message), EventLogEntryType.Error, "WebClt_DownloadStringCompleted")
        End If
        ' The client from Env_Msg_Unzip is disposed once its request ends, whether or not it
        ' failed.
        CType(sender, WebClient).Dispose()
    End Sub


    '------------------------------- Evento de Envio de Archivos a Través de Internet Comienzo -------------------
    'Evento de reporte de progreso de envio.
    Private Sub WebClt_UploadProgressChanged(ByVal sender As Object, ByVal e As System.Net.UploadProgressChangedEventArgs)
        ' Logs every progress event, which can mean many log entries per upload.
        Msg_Log(String.Format("Completado {0}%", e.ProgressPercentage), EventLogEntryType.Information)
    End Sub

    ' Evento de envio completado
    Private Sub WebClt_UploadFileCompleted(ByVal sender As Object, ByVal e As System.Net.UploadFileCompletedEventArgs)
        Dim NomArchRcz As String

        ' Si se cancelo
        If e.Cancelled = True Then Msg_Log("Cancelado", EventLogEntryType.Information)

        ' si hubo problemas
        If e.Error IsNot Nothing Then
            ' On failure only the zip is deleted. The files that went into it stay in TMP, and the
            ' next Env_Pro pass zips them again.
            Msg_Log(String.Format("Error: {0}" & vbCrLf & "Archivo: {1}", e.Error.Message, _NomArchZipAct), EventLogEntryType.Error, "WebClt_UploadFileCompleted")
            ' si hay errores, borrar archivo .zip
            Me.Archs_Brr({IO.Path.Combine(_FldrTmp, _NomArchZipAct)})
        Else
            ' Si todo salió bien 
            ' borrar archivos enviados y mover el .zip a la carpeta BAK
            Msg_Log(String.Format("{0} enviado.", _NomArchZipAct), EventLogEntryType.Information)
            Try
                Msg_Log("Borrando archivos ya comprimidos", EventLogEntryType.Information)
                ' Deletes the files that went into the zip, using the list Env_Pro built.
                Archs_Brr(_LstArch.ToArray())
                Msg_Log("Mover a la carpeta de respaldo", EventLogEntryType.Information)
                ' Keeps the sent zip in BAK as a backup.
                Arch_Mov(My.Computer.FileSystem.CombinePath(_FldrTmp, _NomArchZipAct), _FldrBak)

                ' Enviar mensaje al strsvc
                NomArchRcz = My.Computer.FileSystem.GetName(_NomArchZipAct)
                Msg_Log(String.Format("Mensaje de unzip {0}", NomArchRcz), EventLogEntryType.Information)
                ' Tells the server which zip to unpack, by file name.
                Env_Msg_Unzip(_IDFte, NomArchRcz)
            Catch ex As Exception
                Msg_Log(String.Format("Error: {0}", ex.Message), EventLogEntryType.Error, "WebClt_UploadFileCompleted2")
            End Try
        End If


        ' Released after both success and failure, so the next watcher event or timer can start a
        ' new pass.
        _SkpArchCmb = False
        _FSW.EnableRaisingEvents = True
        Msg_Log(String.Format("Encendiendo monitoreo de {0}", _FldrOut), EventLogEntryType.Information)

        Msg_Log("Fin Envio", EventLogEntryType.Information)
        CType(sender, WebClient).Dispose()
    End Sub

    '------------------------------- Evento de Envio de Archivos a Través de Internet Fin -------------------


    Public Sub Cfg_Bsc(ByRef IDFte As String, ByRef CfgRc As GERc_Cfg, ByRef Ierr As Exception, Optional ByVal EsNtf As Boolean = True)
        Dim ENom As String = ""

        Dim EFldrBas As String = ""

        ' These defaults apply when no node matches: 25 minutes, and an empty server, name and
        ' base folder.
        Dim EMin As String = "25"
        Dim EncNtf As Boolean = False

        Dim XmlMgr As XmlDocument
        Dim Nodes As XmlNodeList

        Dim NS As XmlNamespaceManager
        Dim Srv As String = ""

        Dim EncFte As Boolean = False

        Dim IDFteChk As String

        ' Guardar ID en cache
        IDFteChk = IDFte


        Try
            XmlMgr = New XmlDocument()
            NS = New XmlNamespaceManager(XmlMgr.NameTable)

            ' Cargar archivo de configuracion 
            If EsNtf Then Msg_Log("Intentado cargar archivo de configuración...", EventLogEntryType.Information)
            Dim XmlCfg As New XmlReaderSettings()
            ' DTDs in the remote document are ignored rather than processed.
            XmlCfg.DtdProcessing = DtdProcessing.Ignore
            ' The configuration for all sources is read from one remote XML document, and a
            ' network or parse failure lands in the Catch and sets Ierr.
            Using XmlRdr As XmlReader = XmlReader.Create("http://www.str-config.example/RICCFG/cfg.xml", XmlCfg)
                XmlMgr.Load(XmlRdr)
            End Using
            ' Buscar opciones
            Nodes = XmlMgr.SelectNodes("/Cfgs/Cfg", NS)

            ' Buscar por ID
            If EsNtf Then Msg_Log(String.Format("Buscado parámetros para {0}...", IDFteChk), EventLogEntryType.Information)
            For Each Nodo As XmlNode In Nodes
                ' Compares the upper-cased ID attribute with the ID as passed, so only an
                ' upper-case ID can match, and the first match wins. A node that lacks any of the
                ' attributes read here throws a NullReferenceException, which is caught below.
                If Nodo.Attributes("ID").InnerText.ToUpper() = IDFteChk Then

                    Srv = Nodo.Attributes("Srv").InnerText

                    ENom = Nodo.Attributes("Nom").InnerText

                    EFldrBas = Nodo.Attributes("Bas").InnerText
                    EMin = Nodo.Attributes("Min").InnerText
                    EncFte = True
                    Exit For
                End If
            Next

            ' Logs the result only when EsNtf is True.
            If EsNtf = True Then
                If EncFte = True Then
                    Msg_Log(String.Format("Parámetros encontrados para {0}...", IDFteChk), EventLogEntryType.Information)
                Else
                    Msg_Log(String.Format("No hay parámetros para {0}...", IDFteChk), EventLogEntryType.Information)
                End If
            End If

            ' These fields are written even when nothing matched, so CfgRc then holds the defaults
            ' together with the requested ID. For example, Min="10" gives a MinTmrItv of 10, while
            ' a non-numeric Min throws before any field is set.
            CfgRc.MinTmrItv = CInt(EMin)
            CfgRc.IDFte = IDFteChk
            CfgRc.URLSvr = Srv
            CfgRc.FldrBas = EFldrBas
            CfgRc.Nom = ENom

        Catch ex As Exception
            ' Errors are returned through Ierr and logged as information rather than raised.
            Ierr = ex
            Msg_Log(ex.Message, EventLogEntryType.Information)
        End Try
    End Sub

    Private Function Cfg_Crg(ByVal NomArchCfg As String) As GERc_Cfg
        Dim Cfg As New GERc_Cfg
        ' si existe el archivo de configuración lo carga
        If File.Exists(NomArchCfg) Then
            ' When the file exists, it is deserialized through Dsz; otherwise a new GERc_Cfg is
            ' returned, and nothing is written to disk here.
            Cfg = Cfg.Dsz(NomArchCfg)
            Msg_Log(String.Format("Configuración cargada desde {0}", NomArchCfg), EventLogEntryType.Information)
            Return Cfg
        End If
        ' si no hay archivo de configuración lo crea
        Msg_Log("Creando nueva configuración", EventLogEntryType.Information)
        Return New GERc_Cfg
    End Function

    '------------------------------- Evento de Mensajes de Log -------------------
    Private Sub Msg_Log(ByVal Msg As String, Optional ByVal Tip As Diagnostics.EventLogEntryType = EventLogEntryType.Information, Optional ByVal NomPro As String = "")
        Dim LogMsg As String

        ' Msg "Fin Envio" with no NomPro gives "Fin Envio ", two line breaks, then "Proc: ".
        LogMsg = String.Format("{0} " & vbCrLf & vbCrLf & "Proc: {1}", Msg, NomPro)
        ' Grabar el mensage en el EVENTLOG
        EventLog.WriteEntry(LogMsg, Tip)
    End Sub
    '------------------------------- Evento de Mensajes de Log Fin -------------------

    '------------------------------- Caracteristicas de mensajes para enviar al servidor de STR. Mensajes de Notificación Fin -------------------
    Private Sub Env_Msg(ByVal IdFte As String, ByVal TipEvnRc As wenRC_TipEvn_Enum, ByVal Msg As String)
        Dim App As New WebClient
        ' ID F1, Fte_Ntf and "Fuente activa F1." give
        ' ?IDRc=F1&TipEvnRc=2000&Msg=Fuente%20activa%20F1.; only Msg is escaped.
        Dim ParMsg As String = String.Format("?IDRc={0}&TipEvnRc={1}&Msg={2}", IdFte, CInt(TipEvnRc), System.Uri.EscapeDataString(Msg))
        Dim SvcUri As String = String.Format("{0}MsgGrd.ashx{1}", _URLSrv, ParMsg)

        Msg_Log(String.Format("Mensaje: {0}", SvcUri), EventLogEntryType.Information)
        AddHandler App.DownloadStringCompleted, AddressOf WebCltMsg_DownloadStringCompleted
        Dim Uri As New Uri(SvcUri)

        App.UseDefaultCredentials = True
        ' Sends a GET request whose response body is never read. Only errors are logged, and the
        ' client is disposed in the handler.
        App.DownloadStringAsync(Uri)
    End Sub


    Private Sub WebCltMsg_DownloadStringCompleted(ByVal sender As Object, ByVal e As System.Net.DownloadStringCompletedEventArgs)
        If Not e.Error Is Nothing Then
            Msg_Log(String.Format("Error: WebCltMsg_DownloadStringCompleted {0}", e.Error.Message), EventLogEntryType.Information)
        End If
        CType(sender, WebClient).Dispose()
    End Sub
    '------------------------------- Caracteristicas de mensajes para enviar al servidor de STR. Mensajes de Notificación Fin -------------------

    '------------------------------- Caracteristicas de mensajes para dev descompresión de archivos al servidor Proxy. Comienzo -------------------

    Private Sub Env_Msg_Unzip(ByVal IdFte As String, ByVal ArchZip As String)
        Dim App As New WebClient
        Msg_Log("", EventLogEntryType.Information)
        ' ArchZip is the zip's file name, inserted as given.
        Dim ParMsg As String = String.Format("?ID={0}&ArchZip={1}", IdFte, ArchZip)
        Dim SvcUri As String = String.Format("{0}UnZip.ashx{1}", _URLSrv, ParMsg)

        Msg_Log(String.Format("Mensaje UNZip '{0}'", SvcUri), EventLogEntryType.Information)
        AddHandler App.DownloadStringCompleted, AddressOf WebClt_DownloadStringCompleted
        Dim Uri As New Uri(SvcUri)

        App.UseDefaultCredentials = True
        App.DownloadStringAsync(Uri)
    End Sub
    '------------------------------- Caracteristicas de mensajes para dev descompresión de archivos al servidor Proxy. Fin -------------------

    '----------------------- Eventos de Timers -------------------
    Private Sub _TmrNtf_Elapsed(sender As Object,
                                   ByVal e As System.Timers.ElapsedEventArgs) _
                           Handles _TmrNtf.Elapsed ' Emitir mensaje 
        ' Posts a heartbeat every _MinTmrInterval ms, starting from construction.
        Env_Msg(_IDFte, wenRC_TipEvn_Enum.Fte_Ntf, String.Format("Fuente activa {0}.", _IDFte))
    End Sub


    Private Sub _TmrChkEnv_Elapsed(sender As Object,
                                   ByVal e As System.Timers.ElapsedEventArgs) _
                           Handles _TmrChkEnv.Elapsed ' Determinar si hay envios pendientes
        ' Every ten minutes, retries any zips still waiting in TMP.
        ArchsTMP_Env()
    End Sub

    Private Sub _TmrEsPrm_Elapsed(sender As Object,
                                   ByVal e As System.Timers.ElapsedEventArgs) _
                           Handles _TmrEsPrm.Elapsed ' Verifica si hay necesidad de enviar primera vez los datos que se acumularon
        ' Disables itself first, so it fires only once per start.
        _TmrEsPrm.Enabled = False
        _TmrEsPrm.Stop()

        ' Iniciar el timer de cada Hora
        Msg_Log("Iniciando timer de cada Hora", EventLogEntryType.Information)
        ' Hourly passes begin only from this point.
        _TmrHro.Enabled = True
        _TmrHro.Start()

        Msg_Log("Ejecutando envios de Primera vez", EventLogEntryType.Information)
        ' The hourly timer has already been started, even if this pass is skipped because another
        ' pass holds the claim.
        If _SkpArchCmb = True Then Exit Sub
        _SkpArchCmb = True
        Env_Pro()
    End Sub

    Private Sub _TmrHro_Elapsed(sender As Object,
                                ByVal e As System.Timers.ElapsedEventArgs) _
                       Handles _TmrHro.Elapsed ' Verifica revision cada hora
        Msg_Log("Ejecutando envios de Cada hora", EventLogEntryType.Information)

        If _SkpArchCmb = True Then Exit Sub
        _SkpArchCmb = True
        ' Uses the same claim handshake as the other callers, so an hourly tick that arrives
        ' mid-pass is skipped.
        Env_Pro()
    End Sub
    '----------------------- Eventos de Timers Fin -------------------


End Class
