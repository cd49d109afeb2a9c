<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Errores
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
        Me.tbErrores = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'tbErrores
        '
        Me.tbErrores.BackColor = System.Drawing.Color.White
        Me.tbErrores.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbErrores.Location = New System.Drawing.Point(13, 36)
        Me.tbErrores.MaximumSize = New System.Drawing.Size(228, 117)
        Me.tbErrores.MinimumSize = New System.Drawing.Size(228, 117)
        Me.tbErrores.Multiline = True
        Me.tbErrores.Name = "tbErrores"
        Me.tbErrores.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.tbErrores.Size = New System.Drawing.Size(228, 117)
        Me.tbErrores.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(15, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(46, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Errores.-"
        '
        'Errores
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(198, Byte), Integer), CType(CType(213, Byte), Integer), CType(CType(232, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(259, 165)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tbErrores)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(275, 204)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(275, 204)
        Me.Name = "Errores"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tbErrores As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
