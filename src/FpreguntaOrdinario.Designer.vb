<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FpreguntaOrdinario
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
        Me.components = New System.ComponentModel.Container()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.b_aceptar = New System.Windows.Forms.Button()
        Me.b_cancelar = New System.Windows.Forms.Button()
        Me.chb_guardar = New System.Windows.Forms.CheckBox()
        Me.chb_borrar = New System.Windows.Forms.CheckBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(8, 17)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(332, 15)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "¿ Qué desea hacer con las calificaciones del Ordinario ?"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'b_aceptar
        '
        Me.b_aceptar.BackColor = System.Drawing.Color.White
        Me.b_aceptar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.b_aceptar.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.b_aceptar.ForeColor = System.Drawing.Color.Blue
        Me.b_aceptar.Location = New System.Drawing.Point(177, 129)
        Me.b_aceptar.Name = "b_aceptar"
        Me.b_aceptar.Size = New System.Drawing.Size(68, 24)
        Me.b_aceptar.TabIndex = 2
        Me.b_aceptar.Text = "Aceptar"
        Me.b_aceptar.UseVisualStyleBackColor = False
        '
        'b_cancelar
        '
        Me.b_cancelar.BackColor = System.Drawing.Color.White
        Me.b_cancelar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.b_cancelar.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.b_cancelar.ForeColor = System.Drawing.Color.Red
        Me.b_cancelar.Location = New System.Drawing.Point(265, 129)
        Me.b_cancelar.Name = "b_cancelar"
        Me.b_cancelar.Size = New System.Drawing.Size(68, 24)
        Me.b_cancelar.TabIndex = 2
        Me.b_cancelar.Text = "Cancelar"
        Me.b_cancelar.UseVisualStyleBackColor = False
        '
        'chb_guardar
        '
        Me.chb_guardar.AutoSize = True
        Me.chb_guardar.Location = New System.Drawing.Point(133, 56)
        Me.chb_guardar.Name = "chb_guardar"
        Me.chb_guardar.Size = New System.Drawing.Size(77, 17)
        Me.chb_guardar.TabIndex = 4
        Me.chb_guardar.Text = "Guardarlas"
        Me.ToolTip1.SetToolTip(Me.chb_guardar, "Las calificaciones serán GUARDADAS en kardex.")
        Me.chb_guardar.UseVisualStyleBackColor = True
        '
        'chb_borrar
        '
        Me.chb_borrar.AutoSize = True
        Me.chb_borrar.Location = New System.Drawing.Point(133, 91)
        Me.chb_borrar.Name = "chb_borrar"
        Me.chb_borrar.Size = New System.Drawing.Size(67, 17)
        Me.chb_borrar.TabIndex = 4
        Me.chb_borrar.Text = "Borrarlas"
        Me.ToolTip1.SetToolTip(Me.chb_borrar, "Las calificaciones serán BORRADAS de kardex.")
        Me.chb_borrar.UseVisualStyleBackColor = True
        '
        'FpreguntaOrdinario
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(349, 160)
        Me.ControlBox = False
        Me.Controls.Add(Me.chb_borrar)
        Me.Controls.Add(Me.chb_guardar)
        Me.Controls.Add(Me.b_cancelar)
        Me.Controls.Add(Me.b_aceptar)
        Me.Controls.Add(Me.Label1)
        Me.ForeColor = System.Drawing.Color.Black
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(365, 199)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(365, 199)
        Me.Name = "FpreguntaOrdinario"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Examen Ordinario"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents b_aceptar As System.Windows.Forms.Button
    Friend WithEvents b_cancelar As System.Windows.Forms.Button
    Friend WithEvents chb_guardar As System.Windows.Forms.CheckBox
    Friend WithEvents chb_borrar As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

End Class
