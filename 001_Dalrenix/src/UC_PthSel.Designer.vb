<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UC_PthSel
    Inherits System.Windows.Forms.UserControl

    'UserControl reemplaza a Dispose para limpiar la lista de componentes.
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
        Me.components = New System.ComponentModel.Container()
        Me.cmdAbrFldr = New System.Windows.Forms.Button()
        Me.cmdCmbFldr = New System.Windows.Forms.Button()
        Me.txtFldr = New System.Windows.Forms.TextBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'cmdAbrFldr
        '
        Me.cmdAbrFldr.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAbrFldr.Image = Global.Dalrenix.My.Resources.Resources.AbrFldr
        Me.cmdAbrFldr.Location = New System.Drawing.Point(280, 0)
        Me.cmdAbrFldr.Name = "cmdAbrFldr"
        Me.cmdAbrFldr.Size = New System.Drawing.Size(27, 22)
        Me.cmdAbrFldr.TabIndex = 6
        Me.cmdAbrFldr.UseVisualStyleBackColor = True
        '
        'cmdCmbFldr
        '
        Me.cmdCmbFldr.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCmbFldr.Image = Global.Dalrenix.My.Resources.Resources.Arbol
        Me.cmdCmbFldr.Location = New System.Drawing.Point(252, 0)
        Me.cmdCmbFldr.Name = "cmdCmbFldr"
        Me.cmdCmbFldr.Size = New System.Drawing.Size(27, 22)
        Me.cmdCmbFldr.TabIndex = 7
        Me.cmdCmbFldr.UseVisualStyleBackColor = True
        '
        'txtFldr
        '
        Me.txtFldr.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFldr.Location = New System.Drawing.Point(0, 0)
        Me.txtFldr.Name = "txtFldr"
        Me.txtFldr.Size = New System.Drawing.Size(249, 21)
        Me.txtFldr.TabIndex = 5
        '
        'UC_PthSel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.cmdAbrFldr)
        Me.Controls.Add(Me.cmdCmbFldr)
        Me.Controls.Add(Me.txtFldr)
        Me.Name = "UC_PthSel"
        Me.Size = New System.Drawing.Size(309, 21)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdAbrFldr As System.Windows.Forms.Button
    Friend WithEvents cmdCmbFldr As System.Windows.Forms.Button
    Friend WithEvents txtFldr As System.Windows.Forms.TextBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

End Class
