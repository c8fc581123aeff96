Imports System.ServiceProcess
Imports System.Xml
Imports GE_STR_Cls

Public Class STR_Ctl

#Region "Variables privadas"

    ''' <summary>
    ''' This must equal the installed service name, or every status read fails.
    ''' </summary>
    Private Const _NOMSVC As String = "STR RIC" 'Nombre del Servicio

    Private _CfgRc As GERc_Cfg 'Registro de configuración
    Private _IDFte As String 'ID de la fuente
    Private _NomFldrApp As String 'Nombre de la carpeta de la aplicación
    Private _NomArchCFG As String 'Nombre del archivo de configuración

    Private _STRSvc As ServiceController 'Para controlar el servicio
    Private _StSTRSvc As ServiceControllerStatus 'Estado del servicio de transporte

#End Region

#Region "Configuración"

    Private Sub Cfg_Mos()
        ' Empty values leave their control untouched, so a lookup that found nothing keeps the
        ' previous server, folder and name on screen.
        If _CfgRc Is Nothing Then Exit Sub
        If Not String.IsNullOrEmpty(_CfgRc.IDFte) Then txtIdFte.Text = _CfgRc.IDFte
        If Not String.IsNullOrEmpty(_CfgRc.URLSvr) Then txtURLSrv.Text = _CfgRc.URLSvr
        If Not String.IsNullOrEmpty(_CfgRc.FldrBas) Then psFldrBas.SelPth = _CfgRc.FldrBas
        ' This is guarded by IDFte, not by the interval. A value outside upMin's 0 to 360 range
        ' throws here.
        If Not String.IsNullOrEmpty(_CfgRc.IDFte) Then upMin.Value = _CfgRc.MinTmrItv
        If Not String.IsNullOrEmpty(_CfgRc.Nom) Then lblNom.Text = _CfgRc.Nom
    End Sub

#End Region

#Region "Inicio y fin del formulario"

    Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        'Inicializo variables
        _NomFldrApp = IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.ProgramFiles, "Dalrenix Informatica\STR_Svc")
        _NomArchCFG = IO.Path.Combine(_NomFldrApp, "Cfg.xml")

        'Inicializo la configuración
        _CfgRc = Cfg_Crg(_NomArchCFG)

        'Inicializo el servicio
        _STRSvc = New ServiceController(_NOMSVC)

        If Not _CfgRc Is Nothing Then
            'Si hay configuración: ID de la fuente
            If Not String.IsNullOrEmpty(_CfgRc.IDFte) Then _IDFte = _CfgRc.IDFte
        End If

    End Sub


    Private Sub Scr_Mdo()

        'Si hay ID y el servicio está detenido: habilitar boton iniciar
        toolIniSvc.Enabled = ((txtIdFte.Text <> "") And (STRSvc_EsStop()))

        'Si hay ID y el servicio no está detenido: habilitar boton detener
        toolDetSvc.Enabled = ((txtIdFte.Text <> "") And (Not STRSvc_EsStop()))

        'Si hay ID: habilitar boton buscar cfg
        toolBscCfg.Enabled = (txtIdFte.Text <> "")

        'Si hay ID: habilitar boton guardar cfg
        toolGrdCfg.Enabled = (txtIdFte.Text <> "")

        'Si hay ID: habilitar datos config
        txtURLSrv.Enabled = (txtIdFte.Text <> "")
        psFldrBas.Enabled = (txtIdFte.Text <> "")
        upMin.Enabled = (txtIdFte.Text <> "")

    End Sub

    'Indica si el servicio está detenido o en proceso de detención
    Private Function STRSvc_EsStop() As Boolean

        Try

            ' Status is not refreshed here, so this uses the value cached at the last Refresh.
            Select Case _STRSvc.Status
                Case ServiceControllerStatus.Stopped, ServiceControllerStatus.StopPending
                    Return True
                Case Else
                    Return False
            End Select

        Catch ex As Exception
            ' When the status cannot be read, for example because the service is not installed,
            ' the service counts as stopped. Start is then enabled and Stop is disabled.
            Return True
        End Try

    End Function

    'Muestra el estado del servicio del STR
    Private Sub STRSvc_StChk()

        Try

            ' ServiceController caches Status, so without Refresh the display would not change.
            _STRSvc.Refresh()

            Select Case _STRSvc.Status
                Case ServiceControllerStatus.Paused
                    StMsg_Set("Servicio en Pausa")

                Case ServiceControllerStatus.Running
                    StMsg_Set("Servicio en Ejecución")

                Case ServiceControllerStatus.Stopped
                    StMsg_Set("Servicio Detenido")

                ' Pending states keep whatever message was shown before.
                Case Else
                    Exit Sub
            End Select

        Catch ex As Exception

        End Try

    End Sub

    Private Sub STR_Ctl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Cfg_Mos()

        'Chequear el estado del servicio del STR
        STRSvc_StChk()

        'Seteo el estado de la aplicación  

        Scr_Mdo()

        lblVer.Text = My.Application.Info.Version.ToString

    End Sub

#End Region

#Region "Servicio"

    Private Sub Svc_Ini()
        Try

            Cursor = Cursors.WaitCursor

            StMsg_Set("Iniciando servicio...")

            _STRSvc.Start()
            Dim Lim As Date = Now.AddSeconds(30)

            'Esperar a que comience
            While _STRSvc.Status <> ServiceControllerStatus.Running
                If Now > Lim Then Throw New System.TimeoutException
                Threading.Thread.Sleep(100)

                StMsg_Set("Servicio iniciado.")

                'Refresca el estado del servicio para que se actualice el bucle de ejecución
                _STRSvc.Refresh()
            End While

            Scr_Mdo()

        Catch ex As Exception
            StMsg_Set("Error iniciado el servicio")
            MsgBox(ex.Message, MsgBoxStyle.Critical)

        Finally
            Cursor = Cursors.Default

        End Try
    End Sub

    Private Sub Svc_Det()
        Try
            Cursor = Cursors.WaitCursor

            ' Stop throws when the service cannot be stopped. The message box below shows the
            ' reason.
            _STRSvc.Stop()
            Dim Lim As Date = Now.AddSeconds(30)

            'Esperar a que se detenga
            While _STRSvc.Status <> ServiceControllerStatus.Stopped
                If Now > Lim Then Throw New System.TimeoutException
                ' Polling here is every 500 ms.
                Threading.Thread.Sleep(500)

                StMsg_Set("Deteniendo servicio...")

                'Refresca el estado del servicio para que se actualice el bucle de ejecución
                _STRSvc.Refresh()
            End While

            StMsg_Set("Servicio Detenido.")

            Scr_Mdo()

        Catch ex As Exception
            StMsg_Set("Error deteniendo el servicio")
            MsgBox(ex.Message, MsgBoxStyle.Critical)

        Finally
            Cursor = Cursors.Default
        End Try
    End Sub


#End Region

#Region "Eventos BD"

    Private Sub txtIdFte_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtIdFte.TextChanged
        ' Cfg_Mos setting the text also lands here, so _IDFte follows loaded or fetched IDs.
        _IDFte = txtIdFte.Text

        Scr_Mdo()
    End Sub

#End Region

#Region "Eventos botones de configuración"

    Private Sub txtURLSrv_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtURLSrv.TextChanged
        Scr_Mdo()
    End Sub

    Private Sub psFldrBas_FldrChg() Handles psFldrBas.FldrChg
        Scr_Mdo()
    End Sub

    Private Sub upMin_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles upMin.ValueChanged
        Scr_Mdo()
    End Sub

    Private Sub toolBscCfg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolBscCfg.Click

        Dim Ierr As Exception = Nothing

        Try

            Cursor = Cursors.WaitCursor

            'Buscar configuración desde Web

            Cfg_Bsc(_IDFte, _CfgRc, Ierr, False)

            'Mostrar la configuración recibida
            Cfg_Mos()

        Catch ex As Exception
            ' Cfg_Bsc catches its own errors into Ierr, so this only sees errors raised while
            ' showing the result.
            MsgBox(ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.OkCancel)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub toolDetSvc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolDetSvc.Click

        Svc_Det()

    End Sub

    Private Sub toolIniSvc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolIniSvc.Click

        Svc_Ini()

    End Sub

    Private Sub toolGrdCfg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolGrdCfg.Click

        Try

            StMsg_Set("Guardando configuración...")

            Cursor = Cursors.WaitCursor

            _CfgRc.IDFte = txtIdFte.Text
            ' upMin is limited to 0 to 360 by the designer, so CInt cannot overflow.
            _CfgRc.MinTmrItv = CInt(upMin.Value)
            _CfgRc.URLSvr = txtURLSrv.Text
            _CfgRc.FldrBas = psFldrBas.SelPth

            _CfgRc.Sz(_NomArchCFG)

            StMsg_Set("Configuración guardada.")

        Catch ex As Exception
            StMsg_Set(ex.Message)
            MsgBox(ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.OkCancel)
        Finally
            Cursor = Cursors.Default
        End Try

        ' This sits outside the Try, so it also runs when the save failed. EvntLog gets its Source
        ' and Log only here.
        If Not EventLog.SourceExists("GE_STR_Svc") Then System.Diagnostics.EventLog.CreateEventSource("GE_STR_Svc", "GE_STR_SvcLog")
        EvntLog.Source = "GE_STR_Svc"
        EvntLog.Log = "GE_STR_SvcLog"

        Scr_Mdo()

    End Sub

#End Region

#Region "Eventos Menú"

    Private Sub toolSal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolSal.Click
        Me.Close()
    End Sub

#End Region

#Region "Métodos"

    'Loguea en el Log
    Private Sub Msg_Log(ByVal Msg As String, Optional ByVal Tip As EventLogEntryType = EventLogEntryType.Information, _
                        Optional ByVal NomPro As String = "")

        ' The entry is the message, a blank line, then NomPro.
        EvntLog.WriteEntry(Msg & vbCrLf & vbCrLf & NomPro, Tip)

    End Sub

    'Levanta la configuración desde el servidor Web
    Private Sub Cfg_Bsc(ByRef IDFte As String, ByRef CfgRc As GERc_Cfg, ByRef Ierr As Exception, _
                        Optional ByVal EsNtf As Boolean = True)

        Dim RutFld As String = "" 'Ruta de la carpeta base
        Dim MinTmrItv As String = "25" 'Verificación del contenido de la carpeta, en minutos
        Dim IDFteUpp As String 'IDFte en mayúscula
        Dim EncFte As Boolean = False 'Establece si hay o no cfg
        Dim NomFte As String = "" 'Nombre de la fuente

        'Cargar los datos en memoria
        Dim SrvSTR As String = "" 'Servidor del STR

        Dim Doc As XmlDocument
        Dim lst As XmlNodeList
        Dim Nod As XmlNode 'Para buscar un nodo

        IDFteUpp = UCase(IDFte)

        Try

            Doc = New XmlDocument

            Dim nsm As New XmlNamespaceManager(Doc.NameTable)

            If EsNtf Then Msg_Log("Intentado cargar archivo de configuración...")

            Dim Sett As New XmlReaderSettings
            Sett.DtdProcessing = DtdProcessing.Prohibit
            ' A document that contains a DTD makes Load throw. The Catch below takes it into Ierr,
            ' and CfgRc is left as it was.
            Using Rdr As XmlReader = XmlReader.Create("http://cfg.example/RICCFG/cfg.xml", Sett)
                Doc.Load(Rdr)
            End Using

            ' The namespace manager is empty, so this unprefixed path matches only elements
            ' without a namespace. A default xmlns on the file makes the list empty.
            lst = Doc.SelectNodes("/Cfgs/Cfg", nsm)

            If EsNtf Then
                Dim txtMsg As String = String.Format("Buscado parámetros para {0}...", IDFteUpp)
                Msg_Log(txtMsg)
                StMsg_Set(txtMsg)
            End If

            'Buscar el ID
            For Each Nod In lst

                ' The match ignores case on both sides, so "ab1" finds ID="AB1". The first match
                ' wins and later duplicates are ignored. A Cfg node without an ID, Srv, Nom, Bas
                ' or Min attribute throws before any field is copied.
                If Nod.Attributes("ID").InnerText.ToUpper = IDFteUpp Then
                    'Encontrado
                    SrvSTR = Nod.Attributes("Srv").InnerText
                    NomFte = Nod.Attributes("Nom").InnerText
                    RutFld = Nod.Attributes("Bas").InnerText
                    MinTmrItv = Nod.Attributes("Min").InnerText
                    EncFte = True
                    Exit For
                End If
            Next

            If EsNtf Then
                If EncFte Then
                    Dim txtMsg As String = String.Format("Parámetros encontrados para {0}...", IDFteUpp)
                    Msg_Log(txtMsg)
                    StMsg_Set(txtMsg)
                Else
                    Dim txtMsg As String = String.Format("No hay parámetros para {0}...", IDFteUpp)
                    Msg_Log(txtMsg)
                    StMsg_Set(txtMsg)
                End If
            End If

            'Cargar los datos
            ' With no match, CfgRc gets the upper-cased ID, empty Srv, Bas and Nom, and an
            ' interval of 25. If Min is not numeric, CInt throws before any field is overwritten.
            CfgRc.MinTmrItv = CInt(MinTmrItv)
            CfgRc.IDFte = IDFteUpp
            CfgRc.URLSvr = SrvSTR
            CfgRc.FldrBas = RutFld
            CfgRc.Nom = NomFte

        Catch ex As Exception
            Ierr = ex
            Msg_Log(ex.Message)
            StMsg_Set(ex.Message)
        End Try

    End Sub

    Private Function Cfg_Crg(ByVal NomArchCfg As String) As GERc_Cfg

        Cfg_Crg = New GERc_Cfg

        StMsg_Set("Cargando configuración...")

        'Si existe el archivo de configuración, lo cargo
        If IO.File.Exists(NomArchCfg) Then
            Cfg_Crg = Cfg_Crg.Dsz(NomArchCfg)
            StMsg_Set("Configuración cargada.")
            Exit Function
        End If

        StMsg_Set("Nueva configuración creada.")

    End Function

#End Region

#Region "Métodos del status bar"

    Private Sub StMsg_Set(Optional ByVal Msg As String = "")

        lblMsg.Text = Msg

        ' DoEvents repaints the label during the blocking loops. It also runs queued clicks, so
        ' another handler can start before the caller continues.
        My.Application.DoEvents()

    End Sub

#End Region

End Class
