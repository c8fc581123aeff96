Imports System.Reflection
Imports Dalrenix.Tests.Entorno

<Collection("STR")>
Public Class UC_Pruebas

    <Fact>
    Sub UC_ArchSel_un_archivo_escrito_avisa_y_uno_que_falta_lanza()
        Dim Uc As New UC_ArchSel, Arch As Integer = 0, Txt As Integer = 0
        AddHandler Uc.ArchChg, Sub() Arch += 1
        AddHandler Uc.TxtChg, Sub(s, e) Txt += 1
        Dim Box As TextBox = Uc.Controls("txtArch")

        Llamar(Box, "OnValidated", EventArgs.Empty)
        Assert.Equal(0, Arch)

        Box.Text = Path.GetTempFileName()
        Llamar(Box, "OnValidated", EventArgs.Empty)
        Assert.Equal(1, Arch)

        Box.Text = "/no/existe.txt"
        Dim Ex = Assert.Throws(Of TargetInvocationException)(Sub() Llamar(Box, "OnValidated", EventArgs.Empty))
        Assert.IsType(Of FileNotFoundException)(Ex.InnerException)
        Assert.Equal(1, Arch)
        Assert.Equal(2, Txt)
    End Sub

    <Fact>
    Sub UC_PthSel_SelPth_llena_el_texto_y_abrir_sigue_su_largo()
        Dim Uc As New UC_PthSel, Dir As String = Tmp()
        Dim Abr As Button = Uc.Controls("cmdAbrFldr")

        Uc.SelPth = Dir
        Assert.Equal(Dir, Uc.Controls("txtFldr").Text)
        Assert.True(Abr.Enabled)

        Uc.SelPth = ""
        Assert.False(Abr.Enabled)
    End Sub

    <Fact>
    Sub UC_PthSel_una_carpeta_que_falta_se_crea_solo_con_Si()
        Dim Uc As New UC_PthSel, Chg As Integer = 0
        AddHandler Uc.FldrChg, Sub() Chg += 1
        Dim Box As TextBox = Uc.Controls("txtFldr")
        Dim Dir As String = Path.Combine(Tmp(), "Nueva")
        Box.Text = Dir

        Dim Pregunta = Responder(DialogResult.No)
        Llamar(Box, "OnValidated", EventArgs.Empty)
        Assert.True(Pregunta())
        Assert.False(Directory.Exists(Dir))
        Assert.Equal(1, Chg)

        Responder(DialogResult.Yes)
        Llamar(Box, "OnValidated", EventArgs.Empty)
        Assert.True(Directory.Exists(Dir))
        Assert.Equal(2, Chg)
    End Sub
End Class
