<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class STR_Ctl
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(STR_Ctl))
        Me.mnuMain = New System.Windows.Forms.MenuStrip
        Me.mnuArch = New System.Windows.Forms.ToolStripMenuItem
        Me.toolSal = New System.Windows.Forms.ToolStripMenuItem
        Me.toolMain = New System.Windows.Forms.ToolStrip
        Me.toolIniSvc = New System.Windows.Forms.ToolStripButton
        Me.toolDetSvc = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.toolBscCfg = New System.Windows.Forms.ToolStripButton
        Me.toolGrdCfg = New System.Windows.Forms.ToolStripButton
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.upMin = New System.Windows.Forms.NumericUpDown
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.psFldrBas = New Dalrenix.UC_PthSel
        Me.lblNom = New System.Windows.Forms.Label
        Me.txtURLSrv = New System.Windows.Forms.TextBox
        Me.txtIdFte = New System.Windows.Forms.TextBox
        Me.lblIdRIC = New System.Windows.Forms.Label
        Me.lblURLSvr = New System.Windows.Forms.Label
        Me.stMain = New System.Windows.Forms.StatusStrip
        Me.lblMsg = New System.Windows.Forms.ToolStripStatusLabel
        Me.EvntLog = New System.Diagnostics.EventLog
        Me.lblVer = New System.Windows.Forms.Label
        Me.mnuMain.SuspendLayout()
        Me.toolMain.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.upMin, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.stMain.SuspendLayout()
        CType(Me.EvntLog, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'mnuMain
        '
        Me.mnuMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuArch})
        Me.mnuMain.Location = New System.Drawing.Point(0, 0)
        Me.mnuMain.Name = "mnuMain"
        Me.mnuMain.Size = New System.Drawing.Size(390, 24)
        Me.mnuMain.TabIndex = 0
        Me.mnuMain.Text = "MenuStrip1"
        '
        'mnuArch
        '
        Me.mnuArch.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolSal})
        Me.mnuArch.Name = "mnuArch"
        Me.mnuArch.Size = New System.Drawing.Size(60, 20)
        Me.mnuArch.Text = "&Archivo"
        '
        'toolSal
        '
        Me.toolSal.Name = "toolSal"
        Me.toolSal.Size = New System.Drawing.Size(96, 22)
        Me.toolSal.Text = "&Salir"
        '
        'toolMain
        '
        Me.toolMain.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.toolMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolIniSvc, Me.toolDetSvc, Me.ToolStripSeparator1, Me.toolBscCfg, Me.toolGrdCfg})
        Me.toolMain.Location = New System.Drawing.Point(0, 24)
        Me.toolMain.MaximumSize = New System.Drawing.Size(300, 48)
        Me.toolMain.MinimumSize = New System.Drawing.Size(300, 48)
        Me.toolMain.Name = "toolMain"
        Me.toolMain.Size = New System.Drawing.Size(300, 48)
        Me.toolMain.TabIndex = 1
        Me.toolMain.Text = "toolMain"
        '
        'toolIniSvc
        '
        Me.toolIniSvc.Image = My.Resources.Resources.Play2
        Me.toolIniSvc.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolIniSvc.Name = "toolIniSvc"
        Me.toolIniSvc.Size = New System.Drawing.Size(75, 45)
        Me.toolIniSvc.Text = "&Iniciar"
        Me.toolIniSvc.ToolTipText = "Iniciar servicio transporte"
        '
        'toolDetSvc
        '
        Me.toolDetSvc.Image = My.Resources.Resources.Stop2
        Me.toolDetSvc.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolDetSvc.Name = "toolDetSvc"
        Me.toolDetSvc.Size = New System.Drawing.Size(84, 45)
        Me.toolDetSvc.Text = "&Detener"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 48)
        '
        'toolBscCfg
        '
        Me.toolBscCfg.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolBscCfg.Image = My.Resources.Resources.Web
        Me.toolBscCfg.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolBscCfg.Name = "toolBscCfg"
        Me.toolBscCfg.Size = New System.Drawing.Size(36, 45)
        Me.toolBscCfg.Text = "Buscar configuración"
        '
        'toolGrdCfg
        '
        Me.toolGrdCfg.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolGrdCfg.Image = My.Resources.Resources.Box04
        Me.toolGrdCfg.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolGrdCfg.Name = "toolGrdCfg"
        Me.toolGrdCfg.Size = New System.Drawing.Size(36, 45)
        Me.toolGrdCfg.Text = "Guardar configuración"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.lblVer)
        Me.GroupBox1.Controls.Add(Me.upMin)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.psFldrBas)
        Me.GroupBox1.Controls.Add(Me.lblNom)
        Me.GroupBox1.Controls.Add(Me.txtURLSrv)
        Me.GroupBox1.Controls.Add(Me.txtIdFte)
        Me.GroupBox1.Controls.Add(Me.lblIdRIC)
        Me.GroupBox1.Controls.Add(Me.lblURLSvr)
        Me.GroupBox1.Location = New System.Drawing.Point(0, 85)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(390, 133)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Parámetros"
        '
        'upMin
        '
        Me.upMin.Location = New System.Drawing.Point(130, 94)
        Me.upMin.Maximum = New Decimal(New Integer() {360, 0, 0, 0})
        Me.upMin.Name = "upMin"
        Me.upMin.Size = New System.Drawing.Size(43, 20)
        Me.upMin.TabIndex = 11
        Me.upMin.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 96)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(108, 13)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "Min para notificación:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(51, 71)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(73, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Carpeta base:"
        '
        'psFldrBas
        '
        Me.psFldrBas.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.psFldrBas.Location = New System.Drawing.Point(130, 71)
        Me.psFldrBas.Name = "psFldrBas"
        Me.psFldrBas.SelPth = Nothing
        Me.psFldrBas.Size = New System.Drawing.Size(232, 21)
        Me.psFldrBas.TabIndex = 5
        '
        'lblNom
        '
        Me.lblNom.AutoSize = True
        Me.lblNom.Location = New System.Drawing.Point(175, 23)
        Me.lblNom.Name = "lblNom"
        Me.lblNom.Size = New System.Drawing.Size(16, 13)
        Me.lblNom.TabIndex = 4
        Me.lblNom.Text = "..."
        '
        'txtURLSrv
        '
        Me.txtURLSrv.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtURLSrv.Location = New System.Drawing.Point(130, 45)
        Me.txtURLSrv.Name = "txtURLSrv"
        Me.txtURLSrv.Size = New System.Drawing.Size(233, 20)
        Me.txtURLSrv.TabIndex = 3
        '
        'txtIdFte
        '
        Me.txtIdFte.Location = New System.Drawing.Point(130, 20)
        Me.txtIdFte.MaxLength = 4
        Me.txtIdFte.Name = "txtIdFte"
        Me.txtIdFte.Size = New System.Drawing.Size(39, 20)
        Me.txtIdFte.TabIndex = 1
        '
        'lblIdRIC
        '
        Me.lblIdRIC.AutoSize = True
        Me.lblIdRIC.Location = New System.Drawing.Point(67, 23)
        Me.lblIdRIC.Name = "lblIdRIC"
        Me.lblIdRIC.Size = New System.Drawing.Size(57, 13)
        Me.lblIdRIC.TabIndex = 0
        Me.lblIdRIC.Text = "ID Fuente:"
        '
        'lblURLSvr
        '
        Me.lblURLSvr.AutoSize = True
        Me.lblURLSvr.Location = New System.Drawing.Point(50, 48)
        Me.lblURLSvr.Name = "lblURLSvr"
        Me.lblURLSvr.Size = New System.Drawing.Size(74, 13)
        Me.lblURLSvr.TabIndex = 2
        Me.lblURLSvr.Text = "URL Servidor:"
        '
        'stMain
        '
        Me.stMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblMsg})
        Me.stMain.Location = New System.Drawing.Point(0, 228)
        Me.stMain.Name = "stMain"
        Me.stMain.Size = New System.Drawing.Size(390, 22)
        Me.stMain.TabIndex = 9
        Me.stMain.Text = "StatusStrip1"
        '
        'lblMsg
        '
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(375, 17)
        Me.lblMsg.Spring = True
        Me.lblMsg.Text = "..."
        Me.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'EvntLog
        '
        Me.EvntLog.SynchronizingObject = Me
        '
        'lblVer
        '
        Me.lblVer.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblVer.Location = New System.Drawing.Point(284, 114)
        Me.lblVer.Name = "lblVer"
        Me.lblVer.Size = New System.Drawing.Size(100, 16)
        Me.lblVer.TabIndex = 12
        Me.lblVer.Text = "..."
        Me.lblVer.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'STR_Ctl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(390, 250)
        Me.Controls.Add(Me.stMain)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.toolMain)
        Me.Controls.Add(Me.mnuMain)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.mnuMain
        Me.Name = "STR_Ctl"
        Me.Text = "Control del Servicio de Transporte RIC"
        Me.mnuMain.ResumeLayout(False)
        Me.mnuMain.PerformLayout()
        Me.toolMain.ResumeLayout(False)
        Me.toolMain.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.upMin, System.ComponentModel.ISupportInitialize).EndInit()
        Me.stMain.ResumeLayout(False)
        Me.stMain.PerformLayout()
        CType(Me.EvntLog, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents mnuMain As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuArch As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolSal As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolMain As System.Windows.Forms.ToolStrip
    Friend WithEvents toolIniSvc As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolDetSvc As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents toolBscCfg As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolGrdCfg As System.Windows.Forms.ToolStripButton
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents upMin As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents psFldrBas As Dalrenix.UC_PthSel
    Friend WithEvents lblNom As System.Windows.Forms.Label
    Friend WithEvents txtURLSrv As System.Windows.Forms.TextBox
    Friend WithEvents txtIdFte As System.Windows.Forms.TextBox
    Friend WithEvents lblIdRIC As System.Windows.Forms.Label
    Friend WithEvents lblURLSvr As System.Windows.Forms.Label
    Friend WithEvents stMain As System.Windows.Forms.StatusStrip
    Friend WithEvents lblMsg As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents EvntLog As System.Diagnostics.EventLog
    Friend WithEvents lblVer As System.Windows.Forms.Label

End Class
