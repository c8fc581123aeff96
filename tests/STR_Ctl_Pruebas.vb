Imports Dalrenix.Tests.Entorno

<Collection("STR")>
Public Class STR_Ctl_Pruebas

    <Fact>
    Sub Al_abrir_muestra_la_configuracion_guardada_o_crea_una_nueva()
        File.Delete(ArchCfg)
        Using Frm As New STR_Ctl
            Frm.Show()
            Assert.Equal("Nueva configuración creada.", Mbr(Frm, "lblMsg").Text)
            Assert.Equal("", Mbr(Frm, "txtIdFte").Text)
        End Using

        Cfg_Grd("AB12", "/tmp/STR/AB12", 7)
        Using Frm As New STR_Ctl
            Frm.Show()
            Assert.Equal("AB12", Mbr(Frm, "txtIdFte").Text)
            Assert.Equal("http://127.0.0.1:8085/", Mbr(Frm, "txtURLSrv").Text)
            Assert.Equal("/tmp/STR/AB12", Mbr(Frm, "psFldrBas").SelPth)
            Assert.Equal(7D, Mbr(Frm, "upMin").Value)
            Assert.Equal("Fuente AB12", Mbr(Frm, "lblNom").Text)
            Assert.Equal(GetType(STR_Ctl).Assembly.GetName().Version.ToString(), Mbr(Frm, "lblVer").Text)
            Assert.Equal("Configuración cargada.", Mbr(Frm, "lblMsg").Text)
        End Using
    End Sub

    <Fact>
    Sub Buscar_llena_los_datos_del_ID_escrito_en_otro_caso_y_sin_ID_deja_los_anteriores()
        File.Delete(ArchCfg)
        Using Frm As New STR_Ctl
            Frm.Show()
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
    Sub Los_botones_siguen_al_ID_Iniciar_muestra_el_error_y_Salir_cierra()
        File.Delete(ArchCfg)
        Dim Frm As New STR_Ctl
        Frm.Show()
        For Each Nom In {"toolIniSvc", "toolDetSvc", "toolBscCfg", "toolGrdCfg", "txtURLSrv", "upMin"}
            Assert.False(Mbr(Frm, Nom).Enabled, Nom)
        Next

        Mbr(Frm, "txtIdFte").Text = "AB12"
        For Each Nom In {"toolIniSvc", "toolBscCfg", "toolGrdCfg", "txtURLSrv", "upMin"}
            Assert.True(Mbr(Frm, Nom).Enabled, Nom)
        Next
        Assert.False(Mbr(Frm, "toolDetSvc").Enabled)

        'Mono no tiene administrador de servicios: ServiceController.Start lanza NotImplementedException
        Dim Msg = Responder(DialogResult.OK)
        Mbr(Frm, "toolIniSvc").PerformClick()
        Assert.True(Msg())
        Assert.Equal("Error iniciado el servicio", Mbr(Frm, "lblMsg").Text)

        Mbr(Frm, "toolSal").PerformClick()
        Assert.True(Frm.IsDisposed)
    End Sub
End Class
