''' <summary>
''' A user control that keeps a folder path in a text box, with one button to browse for a folder
''' and one to open the current path through the shell. The field _Fldr holds the path: the browse
''' dialog, the SelPth setter and leaving a non-empty text box all update it. Only browsing and
''' leaving the box raise FldrChg. The Enabled setter applies to the text box and both buttons, and
''' the open button also needs non-empty text.
''' </summary>
Public Class UC_PthSel
    Event FldrChg()
    Private Sub Scr_Mdo()
        ' Enables the open button only while the control is enabled and there is text.
        cmdAbrFldr.Enabled = _Enabled AndAlso txtFldr.Text.Length > 0
    End Sub
    Private Sub Fldr_Cre(ByVal Fldr As String)
        Try
            ' CreateDirectory also creates any missing parent folders. A failure is shown in a
            ' message box instead of being thrown to the caller.
            System.IO.Directory.CreateDirectory(Fldr)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Fldr)
        End Try
    End Sub
    Private Sub cmdAbrFldr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAbrFldr.Click
        Dim Shl As New Process
        With Shl.StartInfo
            .FileName = txtFldr.Text
            ' With shell execute, a folder path is opened by the shell instead of being started as
            ' a program.
            .UseShellExecute = True
        End With
        Try
            Shl.Start()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, txtFldr.Text)
        Finally
            Shl.Dispose()
        End Try
    End Sub
    Dim _Fldr As String
    Private Sub cmdCmbFldr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCmbFldr.Click
        Dim FldrBrsDlg As New System.Windows.Forms.FolderBrowserDialog
        ' Opens the dialog at the last folder set, chosen or typed.
        FldrBrsDlg.SelectedPath = _Fldr
        FldrBrsDlg.ShowNewFolderButton = True
        Dim SelDlg As DialogResult = FldrBrsDlg.ShowDialog
        If SelDlg = Windows.Forms.DialogResult.OK Then
            ' Only OK updates anything; Cancel leaves the path and text unchanged and raises no
            ' event.
            _Fldr = FldrBrsDlg.SelectedPath
            txtFldr.Text = _Fldr
            RaiseEvent FldrChg()
        End If
        FldrBrsDlg.Dispose()
    End Sub
    Property SelPth() As String
        Get
            Return _Fldr
        End Get
        Set(ByVal Fldr As String)
            _Fldr = Fldr
            ' Setting the text raises TextChanged, which refreshes the open button, but this
            ' setter never raises FldrChg.
            txtFldr.Text = _Fldr
        End Set
    End Property
    Private _Enabled As Boolean
    Property Enabled() As Boolean
        Get
            Return _Enabled
        End Get
        Set(ByVal Val As Boolean)
            _Enabled = Val
            txtFldr.Enabled = _Enabled
            ' Scr_Mdo reads _Enabled, so it must run after the field is assigned.
            Scr_Mdo()
            cmdCmbFldr.Enabled = _Enabled
        End Set
    End Property
    Private Sub txtFldr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFldr.Validated
        ' Clearing the box keeps the previous path in SelPth and raises nothing.
        If txtFldr.Text = String.Empty Then Exit Sub
        Dim Msg As String = String.Format("La carpeta {0}, no existe. ¿Desea crearla?", txtFldr.Text)
        Dim Res As MsgBoxResult

        If Not System.IO.Directory.Exists(txtFldr.Text) Then
            Res = MsgBox(Msg, MsgBoxStyle.YesNoCancel + MsgBoxStyle.Question, txtFldr.Text)
            If Res = MsgBoxResult.Yes Then
                Fldr_Cre(txtFldr.Text)
            End If
        End If
        ' Raised whether or not the folder exists or was created, including after No or Cancel.
        _Fldr = txtFldr.Text
        RaiseEvent FldrChg()
    End Sub
    Sub New()

        InitializeComponent()
        Enabled = True
        ToolTip1.SetToolTip(cmdAbrFldr, "Abrir carpeta")
        ToolTip1.SetToolTip(cmdCmbFldr, "Cambiar carpeta")
    End Sub

    Private Sub txtFldr_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFldr.TextChanged
        Scr_Mdo()
    End Sub
End Class
