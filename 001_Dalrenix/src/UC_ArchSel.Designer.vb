<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UC_ArchSel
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
        Me.txtArch = New System.Windows.Forms.TextBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdCmbArch = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'txtArch
        '
        Me.txtArch.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtArch.Location = New System.Drawing.Point(0, 0)
        Me.txtArch.Name = "txtArch"
        Me.txtArch.Size = New System.Drawing.Size(303, 21)
        Me.txtArch.TabIndex = 8
        '
        'cmdCmbArch
        '
        Me.cmdCmbArch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCmbArch.Image = Global.Dalrenix.My.Resources.Resources.Arch
        Me.cmdCmbArch.Location = New System.Drawing.Point(307, 0)
        Me.cmdCmbArch.Margin = New System.Windows.Forms.Padding(0)
        Me.cmdCmbArch.Name = "cmdCmbArch"
        Me.cmdCmbArch.Size = New System.Drawing.Size(27, 21)
        Me.cmdCmbArch.TabIndex = 9
        Me.cmdCmbArch.UseVisualStyleBackColor = True
        '
        'UC_ArchSel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.cmdCmbArch)
        Me.Controls.Add(Me.txtArch)
        Me.Name = "UC_ArchSel"
        Me.Size = New System.Drawing.Size(334, 21)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdCmbArch As System.Windows.Forms.Button
    Friend WithEvents txtArch As System.Windows.Forms.TextBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
