' Ejemplo de los controles UC_ArchSel y UC_PthSel: muestra sus eventos en una etiqueta y en la consola
Public Class UC_Ejemplo
    Inherits Form

    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach the three handlers to these controls
    ''' without any AddHandler calls.
    ''' </summary>
    Private WithEvents asArch As New UC_ArchSel
    Private WithEvents psFldr As New UC_PthSel
    Private lblEvn As New Label

    Sub New()
        Text = "Ejemplo de UC_ArchSel y UC_PthSel"
        ClientSize = New Drawing.Size(354, 100)
        asArch.SetBounds(10, 10, 334, 21)
        psFldr.SetBounds(10, 40, 334, 21)
        lblEvn.SetBounds(10, 70, 334, 21)
        ' The controls stack 30 pixels apart at y = 10, 40 and 70, each 334 wide, which leaves 10
        ' pixels on both sides of the 354-wide client area.
        Controls.AddRange({asArch, psFldr, lblEvn})
    End Sub

    Private Sub Evn_Mos(ByVal Evn As String)
        ' Every handler goes through here, so the label shows only the latest event while the
        ' console keeps the whole sequence.
        lblEvn.Text = Evn
        Console.WriteLine(Evn)
    End Sub

    Private Sub asArch_ArchChg() Handles asArch.ArchChg
        Evn_Mos("ArchChg: " & asArch.SelArch)
    End Sub

    Private Sub asArch_TxtChg(ByVal sender As Object, ByVal e As EventArgs) Handles asArch.TxtChg
        ' sender is cast to TextBox, so any other sender type throws InvalidCastException here.
        Evn_Mos("TxtChg: " & CType(sender, TextBox).Text)
    End Sub

    Private Sub psFldr_FldrChg() Handles psFldr.FldrChg
        Evn_Mos("FldrChg: " & psFldr.SelPth)
    End Sub

    <STAThread()> _
    Shared Sub Main()
        Application.Run(New UC_Ejemplo)
    End Sub
End Class
