Imports System.Threading
Imports Dalrenix.Tests.Entorno

''' <summary>
''' Being in the "STR" collection makes xUnit share one Entorno with the other test classes and run
''' them one after another, not in parallel. They all write the same Cfg.xml and use the same
''' listener on port 8085.
''' </summary>
<Collection("STR")>
Public Class GE_STR_Svc_Pruebas

    'GE_STR_Svc.exe bajo mono-service, con su registro de eventos en la carpeta Log
    Private Function Svc_Ini(ByVal Log As String) As Process
        ' With --no-daemon, mono-service stays in the foreground, so the returned Process is the
        ' service itself and Kill, WaitForExit and the signals from Senal reach it directly. The
        ' lock file lives in the test's own Log folder, so separate runs do not clash on it.
        Dim Ini As New ProcessStartInfo("mono-service", String.Format("--no-daemon -l:{0}/svc.lock GE_STR_Svc.exe", Log))
        Ini.WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory
        Ini.UseShellExecute = False
        ' local:<folder> makes Mono write the event log as files under that folder, and Log_Txt
        ' reads the service's messages back from there.
        Ini.EnvironmentVariables("MONO_EVENTLOG_TYPE") = "local:" & Log
        Return Process.Start(Ini)
    End Function

    Private Sub Senal(ByVal Svc As Process, ByVal Sen As String)
        ' Sen is the signal name without its dash, so "USR1" becomes kill -USR1 <pid>. The tests
        ' use USR1 to pause, USR2 to continue and TERM to stop, as the log checks after each one
        ' expect.
        Process.Start("kill", String.Format("-{0} {1}", Sen, Svc.Id)).WaitForExit()
    End Sub

    <Fact>
    Sub Arranca_con_la_configuracion_que_guardo_el_panel()
        ' The failed start gets its own log folder, so the DoesNotContain check on LogSin cannot
        ' see lines from the later good start.
        Dim Bas As String = Tmp(), Log As String = Tmp(), LogSin As String = Tmp()

        'Sin Cfg.xml no hay fuente: el inicio lo dice y se detiene
        File.Delete(ArchCfg)
        Dim SvcSin As Process = Svc_Ini(LogSin)
        Try
            ' Esperar polls every 200 ms for up to 30 s. The test waits for the stop message
            ' first, so the start error is only checked once the service has given up.
            Assert.True(Esperar(Function() Log_Txt(LogSin).Contains("STR Servicio Detenido")))
            Assert.Contains("Problema iniciando el servicio: No se encontro ID para la fuente", Log_Txt(LogSin))
            Assert.DoesNotContain("STR Servicio Iniciado", Log_Txt(LogSin))
        Finally
            ' The service may already have ended on its own after stopping. Kill is only needed if
            ' mono-service is still up.
            If Not SvcSin.HasExited Then SvcSin.Kill()
        End Try

        ' The configuration is entered through the panel's controls and its save button, not
        ' through Cfg_Grd. That way the test checks that what the panel saves is what the service
        ' reads.
        Using Frm As New STR_Ctl
            Frm.Show()
            Mbr(Frm, "txtIdFte").Text = "GS01"
            Mbr(Frm, "txtURLSrv").Text = "http://127.0.0.1:8085/"
            Mbr(Frm, "psFldrBas").SelPth = Bas
            ' Five minutes here must come back as 300000 in the service's parameter line (5 × 60 ×
            ' 1000 ms).
            Mbr(Frm, "upMin").Value = 5
            Mbr(Frm, "toolGrdCfg").PerformClick()
            Assert.Equal("Configuración guardada.", Mbr(Frm, "lblMsg").Text)
        End Using

        Dim Svc As Process = Svc_Ini(Log)
        Try
            Assert.True(Esperar(Function() Log_Txt(Log).Contains("STR Servicio Iniciado")))
            ' The expected line keeps the order ID, base folder, interval in milliseconds, then
            ' server URL.
            Assert.Contains(String.Format("Parámetros: GS01, {0}, 300000, http://127.0.0.1:8085/", Bas), Log_Txt(Log))
            ' A start with a configured base folder is expected to leave BAK, OUT and TMP inside
            ' it.
            For Each Sub_ In {"BAK", "OUT", "TMP"}
                Assert.True(Directory.Exists(Path.Combine(Bas, Sub_)), Sub_)
            Next
        Finally
            Svc.Kill()
        End Try
    End Sub

    <Fact>
    Sub Envia_lo_que_llega_a_OUT_y_atiende_pausa_continuar_y_detener()
        Dim Bas As String = Tmp(), Log As String = Tmp()
        ' UnZip.ashx extracts into a folder named after the ID, so SV02's files arrive under
        ' SrvFldr/SV02.
        Dim Rec As String = Path.Combine(SrvFldr, "SV02")
        Cfg_Grd("SV02", Bas)
        Dim Svc As Process = Svc_Ini(Log)
        Try
            Assert.True(Esperar(Function() Log_Txt(Log).Contains("STR Servicio Iniciado")))
            File.WriteAllText(Path.Combine(Bas, "OUT", "uno.txt"), "uno")
            File.WriteAllText(Path.Combine(Bas, "OUT", "dos.txt"), "dos")

            'El servidor recibe el zip con los dos y lo descomprime en la carpeta del ID
            Assert.True(Esperar(Function() File.Exists(Path.Combine(Rec, "uno.txt")) AndAlso File.Exists(Path.Combine(Rec, "dos.txt"))))
            ' Assert.Single shows that both files went out in one zip kept in BAK. Its name is the
            ' ID, then _Env_, then 8 digits, an underscore and 6 digits.
            Dim Zip As String = Path.GetFileName(Assert.Single(Directory.GetFiles(Path.Combine(Bas, "BAK"))))
            Assert.Matches("^SV02_Env_\d{8}_\d{6}\.zip$", Zip)
            Assert.True(File.Exists(Path.Combine(SrvFldr, "Recibidos", Zip)))
            ' After a successful send, nothing is expected to remain in TMP or OUT.
            Assert.Empty(Directory.GetFiles(Path.Combine(Bas, "TMP")))
            Assert.Empty(Directory.GetFiles(Path.Combine(Bas, "OUT")))

            Senal(Svc, "USR1")
            Assert.True(Esperar(Function() Log_Txt(Log).Contains("STR Servicio Pausa")))
            File.WriteAllText(Path.Combine(Bas, "OUT", "tres.txt"), "tres")
            ' During the 8 seconds of pause no send may happen, so tres.txt must still sit in OUT.
            ' After USR2 it must arrive.
            Thread.Sleep(8000)
            Assert.True(File.Exists(Path.Combine(Bas, "OUT", "tres.txt")))

            Senal(Svc, "USR2")
            Assert.True(Esperar(Function() File.Exists(Path.Combine(Rec, "tres.txt"))))

            Senal(Svc, "TERM")
            ' TERM makes mono-service run the stop path and exit. Ten seconds is the limit before
            ' the stop message is checked.
            Assert.True(Svc.WaitForExit(10000))
            Assert.Contains("STR Servicio Detenido", Log_Txt(Log))
        Finally
            If Not Svc.HasExited Then Svc.Kill()
        End Try
    End Sub

    <Fact>
    Sub El_aviso_de_fuente_activa_llega_a_MsgGrd()
        Cfg_Grd("SV03", Tmp())
        ' The service class is built in this process instead of under mono-service. The timer
        ' handler is invoked through reflection, so the test does not wait for the interval.
        Using Svc As New GE_STR_Svc
            ' The two Nothing values fill the handler's sender and event-args parameters.
            Llamar(Svc, "_TmrNtf_Elapsed", Nothing, Nothing)
            ' MsgGrd.ashx appends a timestamp followed by IDRc, TipEvnRc and Msg, joined by tabs.
            ' The line is matched on those last three: SV03, event type 2000 and the notice text.
            Assert.True(Esperar(Function() Leer(Path.Combine(SrvFldr, "MsgGrd.log")).Contains(
                String.Join(vbTab, "SV03", "2000", "Fuente activa SV03."))))
        End Using
    End Sub

    <Fact>
    Sub Los_envios_no_se_cruzan_y_un_cambio_sin_nada_que_enviar_no_frena_los_siguientes()
        ' Clearing the context means the completions of the sends do not depend on the test
        ' thread's context, as when running under the service.
        SynchronizationContext.SetSynchronizationContext(Nothing)
        Dim Bas As String = Tmp(), Out As String = Path.Combine(Bas, "OUT"), Bak As String = Path.Combine(Bas, "BAK")
        Dim Rec As String = Path.Combine(SrvFldr, "SV05")
        Cfg_Grd("SV05", Bas)
        Using Svc As New GE_STR_Svc
            'Un segundo envío mientras sale el primero no toma el zip ni los archivos de aquel
            File.WriteAllText(Path.Combine(Out, "uno.txt"), "uno")
            ' Two calls back to back act as a second tick arriving while the first send is still
            ' going. The checks below expect one received file and one zip in BAK.
            Llamar(Svc, "_TmrHro_Elapsed", Nothing, Nothing)
            Llamar(Svc, "_TmrHro_Elapsed", Nothing, Nothing)
            Assert.True(Esperar(Function() File.Exists(Path.Combine(Rec, "uno.txt"))))
            ' The 3-second wait gives a duplicate send time to show up before the file counts are
            ' checked.
            Thread.Sleep(3000)
            Assert.Equal({"uno.txt"}, Directory.GetFiles(Rec).Select(AddressOf Path.GetFileName))
            Assert.Single(Directory.GetFiles(Bak))
            Assert.Empty(Directory.GetFiles(Path.Combine(Bas, "TMP")))

            'Un cambio en OUT que no deja nada que enviar no hace pasar por alto el siguiente
            Llamar(Svc, "FW_ArchCmb", Nothing, New FileSystemEventArgs(WatcherChangeTypes.Created, Out, "ido.txt"))
            ' The previous call reported a file that is not in OUT, so nothing was sent. This real
            ' file must still go out afterwards.
            File.WriteAllText(Path.Combine(Out, "dos.txt"), "dos")
            Llamar(Svc, "FW_ArchCmb", Nothing, New FileSystemEventArgs(WatcherChangeTypes.Created, Out, "dos.txt"))
            Assert.True(Esperar(Function() File.Exists(Path.Combine(Rec, "dos.txt"))))
        End Using
    End Sub

    <Fact>
    Sub Un_envio_fallido_deja_sus_archivos_en_TMP_y_el_proximo_los_manda_en_su_zip()
        'Como bajo el servicio: sin contexto que reciba el fin de los envíos
        SynchronizationContext.SetSynchronizationContext(Nothing)
        Dim Bas As String = Tmp(), Tmp_ As String = Path.Combine(Bas, "TMP"), Bak As String = Path.Combine(Bas, "BAK")
        Dim Rec As String = Path.Combine(SrvFldr, "SV04")
        Cfg_Grd("SV04", Bas)
        Using Svc As New GE_STR_Svc
            File.WriteAllText(Path.Combine(Bas, "OUT", "uno.txt"), "uno")
            File.WriteAllText(Path.Combine(Bas, "OUT", "dos.txt"), "dos")

            ' Closing the shared listener makes the send fail. Finally restarts it and stores the
            ' new listener in Lsn, so later tests and Entorno.Dispose use the live one even if the
            ' call throws.
            Lsn.Close()
            Try
                Llamar(Svc, "_TmrHro_Elapsed", Nothing, Nothing)
                Thread.Sleep(3000)
            Finally
                Lsn = STR_Srv.Srv_Ini(SrvFldr)
            End Try
            ' OrderBy makes the comparison independent of the order GetFiles returns.
            Assert.Equal({"dos.txt", "uno.txt"}, Directory.GetFiles(Tmp_).Select(AddressOf Path.GetFileName).OrderBy(Function(N) N))
            Assert.Empty(Directory.GetFiles(Bak))

            'El próximo envío los manda en un zip propio, sin el zip fallido dentro
            Llamar(Svc, "_TmrHro_Elapsed", Nothing, Nothing)
            Assert.True(Esperar(Function() File.Exists(Path.Combine(Rec, "uno.txt")) AndAlso File.Exists(Path.Combine(Rec, "dos.txt"))))
            ' The exact sorted list proves no other file arrived. TMP must then be emptied by the
            ' successful send.
            Assert.Equal({"dos.txt", "uno.txt"}, Directory.GetFiles(Rec).Select(AddressOf Path.GetFileName).OrderBy(Function(N) N))
            Assert.Empty(Directory.GetFiles(Tmp_))

            'Cada 10 minutos: un zip que quedó en TMP (detenido durante un envío) se envía de nuevo
            File.Move(Assert.Single(Directory.GetFiles(Bak)), Path.Combine(Tmp_, "SV04_Env_pendiente.zip"))
            ' The ten-minute check is invoked directly. The moved zip's name is one no normal send
            ' produces, so finding it in BAK and in Recibidos shows it was resent unchanged.
            Llamar(Svc, "_TmrChkEnv_Elapsed", Nothing, Nothing)
            Assert.True(Esperar(Function() File.Exists(Path.Combine(Bak, "SV04_Env_pendiente.zip"))))
            Assert.True(File.Exists(Path.Combine(SrvFldr, "Recibidos", "SV04_Env_pendiente.zip")))
            Assert.Empty(Directory.GetFiles(Tmp_))
        End Using
    End Sub
End Class
