Imports Dalrenix.Tests.Entorno

<Collection("STR")>
Public Class STR_Ctl_Pruebas

    <Fact>
    Sub Al_abrir_muestra_la_configuracion_guardada_o_crea_una_nueva()
        ' Entorno keeps the earlier bytes of Cfg.xml and writes them back on dispose, so the tests
        ' may delete or overwrite it.
        File.Delete(ArchCfg)
        Using Frm As New STR_Ctl
            Frm.Show()
            ' With no file, the ID stays empty and the status reads stopped because no service is
            ' running.
            Assert.Equal("Servicio Detenido", Mbr(Frm, "lblMsg").Text)
            Assert.Equal("", Mbr(Frm, "txtIdFte").Text)
        End Using

        ' Seven minutes, rather than a default, shows that upMin really comes from the saved file.
        Cfg_Grd("AB12", "/tmp/STR/AB12", 7)
        Using Frm As New STR_Ctl
            Frm.Show()
            Assert.Equal("AB12", Mbr(Frm, "txtIdFte").Text)
            Assert.Equal("http://127.0.0.1:8085/", Mbr(Frm, "txtURLSrv").Text)
            Assert.Equal("/tmp/STR/AB12", Mbr(Frm, "psFldrBas").SelPth)
            ' NumericUpDown.Value is a Decimal, so the expected 7 is written 7D for Assert.Equal
            ' to match.
            Assert.Equal(7D, Mbr(Frm, "upMin").Value)
            Assert.Equal("Fuente AB12", Mbr(Frm, "lblNom").Text)
            ' lblVer must show the panel assembly's version.
            Assert.Equal(GetType(STR_Ctl).Assembly.GetName().Version.ToString(), Mbr(Frm, "lblVer").Text)
            Assert.Equal("Servicio Detenido", Mbr(Frm, "lblMsg").Text)
        End Using
    End Sub

    <Fact>
    Sub Buscar_llena_los_datos_del_ID_escrito_en_otro_caso_y_sin_ID_deja_los_anteriores()
        File.Delete(ArchCfg)
        Using Frm As New STR_Ctl
            Frm.Show()
            ' The ID is typed in lower case and the search must upper-case it. The expected name
            ' "Fuente de prueba CD34" is not what Cfg_Grd writes, so these values have to come
            ' from the server's cfg.xml.
            Mbr(Frm, "txtIdFte").Text = "cd34"
            Mbr(Frm, "toolBscCfg").PerformClick()
            Assert.Equal("CD34", Mbr(Frm, "txtIdFte").Text)
            Assert.Equal("http://127.0.0.1:8085/", Mbr(Frm, "txtURLSrv").Text)
            Assert.Equal("/tmp/STR/CD34", Mbr(Frm, "psFldrBas").SelPth)
            Assert.Equal(60D, Mbr(Frm, "upMin").Value)
            Assert.Equal("Fuente de prueba CD34", Mbr(Frm, "lblNom").Text)

            'Un ID que no está: quedan el servidor, la carpeta y el nombre; los minutos vuelven a 25
            Mbr(Frm, "txtIdFte").Text = "zz99"
            Mbr(Frm, "toolBscCfg").PerformClick()
            Assert.Equal("ZZ99", Mbr(Frm, "txtIdFte").Text)
            Assert.Equal("http://127.0.0.1:8085/", Mbr(Frm, "txtURLSrv").Text)
            Assert.Equal("/tmp/STR/CD34", Mbr(Frm, "psFldrBas").SelPth)
            Assert.Equal(25D, Mbr(Frm, "upMin").Value)
            Assert.Equal("Fuente de prueba CD34", Mbr(Frm, "lblNom").Text)
        End Using
    End Sub

    <Fact>
    Sub Los_botones_siguen_al_ID_Iniciar_y_Detener_llevan_el_servicio_y_Salir_cierra()
        ' The current MONO_EVENTLOG_TYPE is saved so Finally can restore it. The service the panel
        ' starts inherits the variable set below and logs into Log.
        Dim Log As String = Tmp(), LogAnt As String = Environment.GetEnvironmentVariable("MONO_EVENTLOG_TYPE")
        Cfg_Grd("SC03", Tmp())
        Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" & Log)
        Dim Frm As New STR_Ctl
        Try
            Frm.Show()
            ' With an empty ID, every action button plus the URL and minutes fields must be
            ' disabled.
            Mbr(Frm, "txtIdFte").Text = ""
            For Each Nom In {"toolIniSvc", "toolDetSvc", "toolBscCfg", "toolGrdCfg", "txtURLSrv", "upMin"}
                Assert.False(Mbr(Frm, Nom).Enabled, Nom)
            Next

            Mbr(Frm, "txtIdFte").Text = "SC03"
            For Each Nom In {"toolIniSvc", "toolBscCfg", "toolGrdCfg", "txtURLSrv", "upMin"}
                Assert.True(Mbr(Frm, Nom).Enabled, Nom)
            Next
            ' Detener stays off while no service runs, even once an ID is present.
            Assert.False(Mbr(Frm, "toolDetSvc").Enabled)

            'Iniciar corre GE_STR_Svc.exe, que registra "STR RIC", bajo mono-service
            Mbr(Frm, "toolIniSvc").PerformClick()
            Assert.Equal("Servicio iniciado.", Mbr(Frm, "lblMsg").Text)
            Assert.True(Esperar(Function() Log_Txt(Log).Contains("STR Servicio Iniciado")))
            Assert.True(Mbr(Frm, "toolDetSvc").Enabled)
            Assert.False(Mbr(Frm, "toolIniSvc").Enabled)

            Mbr(Frm, "toolDetSvc").PerformClick()
            Assert.Equal("Servicio Detenido.", Mbr(Frm, "lblMsg").Text)
            Assert.Contains("STR Servicio Detenido", Log_Txt(Log))
            Assert.True(Mbr(Frm, "toolIniSvc").Enabled)
        Finally
            Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", LogAnt)
            ' pkill -f matches the command line. The service "STR RIC" gets the lock file
            ' STR_RIC.lock because spaces become underscores, so this kills a mono-service left
            ' behind by a failed assert.
            Process.Start("pkill", "-f STR_RIC.lock").WaitForExit()
        End Try

        ' Frm is not in a Using, so Salir itself must close and dispose it.
        Mbr(Frm, "toolSal").PerformClick()
        Assert.True(Frm.IsDisposed)
    End Sub
End Class
