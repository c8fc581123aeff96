Imports Dalrenix.Tests.Entorno

<Collection("STR")>
Public Class UC_Pruebas

    <Fact>
    Sub UC_ArchSel_un_archivo_escrito_avisa_con_SelArch_y_uno_que_falta_se_dice()
        Dim Uc As New UC_ArchSel, Arch As Integer = 0, Txt As Integer = 0, Sel As String = ""
        AddHandler Uc.ArchChg, Sub()
                                   Arch += 1
                                   Sel = Uc.SelArch
                               End Sub
        AddHandler Uc.TxtChg, Sub(s, e) Txt += 1
        ' Controls looks the child up by its Name, so the test relies on the control being called
        ' txtArch.
        Dim Box As TextBox = Uc.Controls("txtArch")

        ' OnValidated is invoked by reflection instead of moving focus. An empty box must raise no
        ' ArchChg.
        Llamar(Box, "OnValidated", EventArgs.Empty)
        Assert.Equal(0, Arch)

        ' GetTempFileName creates the file, so this path exists and counts as a valid selection.
        Box.Text = Path.GetTempFileName()
        Llamar(Box, "OnValidated", EventArgs.Empty)
        Assert.Equal(1, Arch)
        Assert.Equal(Box.Text, Sel)

        Box.Text = "/no/existe.txt"
        ' Responder is armed before the call because the MsgBox blocks the thread until the timer
        ' answers OK.
        Dim Aviso = Responder(DialogResult.OK)
        Llamar(Box, "OnValidated", EventArgs.Empty)
        Assert.True(Aviso())
        Assert.Equal(1, Arch)
        Assert.NotEqual(Box.Text, Uc.SelArch)
        ' Two Text assignments give two TxtChg events.
        Assert.Equal(2, Txt)
    End Sub

    <Fact>
    Sub UC_PthSel_SelPth_llena_el_texto_y_abrir_sigue_su_largo()
        Dim Uc As New UC_PthSel, Dir As String = Tmp()
        Dim Abr As Button = Uc.Controls("cmdAbrFldr")
        ' With an empty path, Abrir starts disabled.
        Assert.False(Abr.Enabled)

        Uc.SelPth = Dir
        Assert.Equal(Dir, Uc.Controls("txtFldr").Text)
        Assert.True(Abr.Enabled)

        'Una carpeta que no se abre se dice en un mensaje
        Uc.SelPth = "/no/existe"
        ' The folder "/no/existe" cannot be opened, so a message is expected and answered with OK.
        Dim Aviso = Responder(DialogResult.OK)
        Llamar(Abr, "OnClick", EventArgs.Empty)
        Assert.True(Aviso())

        Uc.SelPth = ""
        Assert.False(Abr.Enabled)
    End Sub

    <Fact>
    Sub UC_PthSel_una_carpeta_que_falta_se_crea_solo_con_Si()
        Dim Uc As New UC_PthSel, Chg As Integer = 0, Sel As String = ""
        AddHandler Uc.FldrChg, Sub()
                                   Chg += 1
                                   Sel = Uc.SelPth
                               End Sub
        Dim Box As TextBox = Uc.Controls("txtFldr")
        Dim Dir As String = Path.Combine(Tmp(), "Nueva")
        Box.Text = Dir

        ' No declines to create the folder, yet FldrChg is still expected to fire.
        Dim Pregunta = Responder(DialogResult.No)
        Llamar(Box, "OnValidated", EventArgs.Empty)
        Assert.True(Pregunta())
        Assert.False(Directory.Exists(Dir))
        Assert.Equal(1, Chg)

        ' The returned check is not kept here. Directory.Exists below shows the Yes was given.
        Responder(DialogResult.Yes)
        Llamar(Box, "OnValidated", EventArgs.Empty)
        Assert.True(Directory.Exists(Dir))
        Assert.Equal(2, Chg)
        Assert.Equal(Dir, Sel)

        'Una carpeta que no se puede crear se dice en un mensaje
        Box.Text = Path.Combine(Path.GetTempFileName(), "Nueva")
        ' GetTempFileName makes a file, so a folder beneath it cannot be created. The answers are
        ' Yes to the question, then OK to the error.
        Dim Aviso = Responder(DialogResult.Yes, DialogResult.OK)
        Llamar(Box, "OnValidated", EventArgs.Empty)
        Assert.True(Aviso())
        Assert.Equal(3, Chg)
    End Sub
End Class
