''' <summary>
''' Keeps one file path and lets the user set it by typing into a text box or by choosing it in an
''' open-file dialog from the button. The chosen path is stored in _Arch and raises ArchChg. Typed
''' text is kept only if it names an existing file. Every text edit is passed on as TxtChg. Enabled
''' switches both child controls together.
''' </summary>
<System.ComponentModel.Description("Control que tiene incorporado un botón que permite seleccionar un archivo")> _
Public Class UC_ArchSel
    Event ArchChg()
    Event TxtChg(ByVal sender As Object, ByVal e As System.EventArgs)
    Dim _Arch As String
    <System.ComponentModel.Description("Establece u obtiene el archivo seleccionado")> _
    Property SelArch() As String
        Get
            Return _Arch
        End Get
        Set(ByVal Arch As String)
            ' Typed text that names an existing file is copied back when the text box validates.
            _Arch = Arch
            ' Writing the text box fires TextChanged, so setting SelArch raises TxtChg but not
            ' ArchChg.
            txtArch.Text = _Arch
        End Set
    End Property
    Dim _DlgFileOpen As New System.Windows.Forms.OpenFileDialog
    <System.ComponentModel.Description("Permite establecer los parámetros del diálogo de apertura de archivo")> _
    Property DlgFileOpen() As OpenFileDialog
        Get
            Return _DlgFileOpen
        End Get
        Set(ByVal Dlg As OpenFileDialog)
            _DlgFileOpen = Dlg
        End Set
    End Property
    Sub New()
        InitializeComponent()
        ' _Enabled starts False, so this brings the field and both child controls to True.
        Enabled = True
        ToolTip1.SetToolTip(cmdCmbArch, "Cambiar archivo")
    End Sub
    Dim _Enabled As Boolean
    Property Enabled() As Boolean
        Get
            Return _Enabled
        End Get
        Set(ByVal Value As Boolean)
            _Enabled = Value
            txtArch.Enabled = _Enabled
            cmdCmbArch.Enabled = _Enabled
        End Set
    End Property
    Private Sub cmdCmbArch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCmbArch.Click
        _DlgFileOpen.FileName = _Arch
        Dim SelDlg As DialogResult = _DlgFileOpen.ShowDialog
        ' On Cancel the stored path and the text box stay as they were and no event is raised.
        If SelDlg = Windows.Forms.DialogResult.OK Then
            _Arch = _DlgFileOpen.FileName
            txtArch.Text = _Arch
            RaiseEvent ArchChg()
        End If
    End Sub

    Private Sub txtArch_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtArch.Validated
        ' Clearing the box returns here without touching _Arch, so SelArch still gives the
        ' previous path.
        If txtArch.Text = String.Empty Then Exit Sub
        ' A non-empty path that is not an existing file is told in a message, and ArchChg is not raised.
        If Not System.IO.File.Exists(txtArch.Text) Then
            MsgBox(String.Format("El archivo {0}, no existe.", txtArch.Text), MsgBoxStyle.Exclamation, txtArch.Text)
            Exit Sub
        End If
        _Arch = txtArch.Text
        RaiseEvent ArchChg()
    End Sub

    Private Sub txtArch_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtArch.TextChanged
        RaiseEvent TxtChg(sender, e)
    End Sub
End Class
