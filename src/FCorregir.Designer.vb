<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FCorregir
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
        Me.b_aceptar = New System.Windows.Forms.Button()
        Me.b_cancelar = New System.Windows.Forms.Button()
        Me.lab_texto_arriba = New System.Windows.Forms.Label()
        Me.chb_promedio_parcial = New System.Windows.Forms.CheckBox()
        Me.chb_examen_ordinario = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'b_aceptar
        '
        Me.b_aceptar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.b_aceptar.ForeColor = System.Drawing.Color.Blue
        Me.b_aceptar.Location = New System.Drawing.Point(225, 154)
        Me.b_aceptar.Name = "b_aceptar"
        Me.b_aceptar.Size = New System.Drawing.Size(60, 27)
        Me.b_aceptar.TabIndex = 1
        Me.b_aceptar.Text = "Aceptar"
        Me.b_aceptar.UseVisualStyleBackColor = False
        '
        'b_cancelar
        '
        Me.b_cancelar.BackColor = System.Drawing.Color.White
        Me.b_cancelar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.b_cancelar.ForeColor = System.Drawing.Color.Red
        Me.b_cancelar.Location = New System.Drawing.Point(310, 154)
        Me.b_cancelar.Name = "b_cancelar"
        Me.b_cancelar.Size = New System.Drawing.Size(60, 27)
        Me.b_cancelar.TabIndex = 1
        Me.b_cancelar.Text = "Cancelar"
        Me.b_cancelar.UseVisualStyleBackColor = False
        '
        'lab_texto_arriba
        '
        Me.lab_texto_arriba.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab_texto_arriba.Location = New System.Drawing.Point(9, 13)
        Me.lab_texto_arriba.Name = "lab_texto_arriba"
        Me.lab_texto_arriba.Size = New System.Drawing.Size(373, 129)
        Me.lab_texto_arriba.TabIndex = 0
        Me.lab_texto_arriba.Text = "Seleccione el examen a coregir"
        '
        'chb_promedio_parcial
        '
        Me.chb_promedio_parcial.AutoSize = True
        Me.chb_promedio_parcial.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chb_promedio_parcial.Location = New System.Drawing.Point(55, 80)
        Me.chb_promedio_parcial.Name = "chb_promedio_parcial"
        Me.chb_promedio_parcial.Size = New System.Drawing.Size(121, 19)
        Me.chb_promedio_parcial.TabIndex = 2
        Me.chb_promedio_parcial.Text = "Promedio Parcial"
        Me.chb_promedio_parcial.UseVisualStyleBackColor = True
        Me.chb_promedio_parcial.Visible = False
        '
        'chb_examen_ordinario
        '
        Me.chb_examen_ordinario.AutoSize = True
        Me.chb_examen_ordinario.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chb_examen_ordinario.Location = New System.Drawing.Point(211, 80)
        Me.chb_examen_ordinario.Name = "chb_examen_ordinario"
        Me.chb_examen_ordinario.Size = New System.Drawing.Size(125, 19)
        Me.chb_examen_ordinario.TabIndex = 2
        Me.chb_examen_ordinario.Text = "Examen Ordinario"
        Me.chb_examen_ordinario.UseVisualStyleBackColor = True
        Me.chb_examen_ordinario.Visible = False
        '
        'FCorregir
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(394, 188)
        Me.ControlBox = False
        Me.Controls.Add(Me.chb_examen_ordinario)
        Me.Controls.Add(Me.chb_promedio_parcial)
        Me.Controls.Add(Me.b_cancelar)
        Me.Controls.Add(Me.b_aceptar)
        Me.Controls.Add(Me.lab_texto_arriba)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.Black
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(410, 227)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(410, 227)
        Me.Name = "FCorregir"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Correción"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents b_aceptar As System.Windows.Forms.Button
    Friend WithEvents b_cancelar As System.Windows.Forms.Button
    Friend WithEvents lab_texto_arriba As System.Windows.Forms.Label
    Friend WithEvents chb_promedio_parcial As System.Windows.Forms.CheckBox
    Friend WithEvents chb_examen_ordinario As System.Windows.Forms.CheckBox
End Class
