<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FPregunta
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
        Me.b_aceptar = New System.Windows.Forms.Button
        Me.b_cancelar = New System.Windows.Forms.Button
        Me.chbMostrar = New System.Windows.Forms.CheckBox
        Me.chbEliminar = New System.Windows.Forms.CheckBox
        Me.RichTextBoxExt2 = New CapturaCalificaciones.RichTextBoxExt
        Me.RichTextBoxExt1 = New CapturaCalificaciones.RichTextBoxExt
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'b_aceptar
        '
        Me.b_aceptar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.b_aceptar.ForeColor = System.Drawing.Color.Blue
        Me.b_aceptar.Location = New System.Drawing.Point(281, 270)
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
        Me.b_cancelar.Location = New System.Drawing.Point(386, 270)
        Me.b_cancelar.Name = "b_cancelar"
        Me.b_cancelar.Size = New System.Drawing.Size(60, 27)
        Me.b_cancelar.TabIndex = 1
        Me.b_cancelar.Text = "Cancelar"
        Me.b_cancelar.UseVisualStyleBackColor = False
        '
        'chbMostrar
        '
        Me.chbMostrar.AutoSize = True
        Me.chbMostrar.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chbMostrar.ForeColor = System.Drawing.Color.Black
        Me.chbMostrar.Location = New System.Drawing.Point(34, 46)
        Me.chbMostrar.Name = "chbMostrar"
        Me.chbMostrar.Size = New System.Drawing.Size(143, 19)
        Me.chbMostrar.TabIndex = 2
        Me.chbMostrar.Text = "Mostrar para Guardar"
        Me.chbMostrar.UseVisualStyleBackColor = True
        '
        'chbEliminar
        '
        Me.chbEliminar.AutoSize = True
        Me.chbEliminar.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chbEliminar.ForeColor = System.Drawing.Color.Black
        Me.chbEliminar.Location = New System.Drawing.Point(248, 46)
        Me.chbEliminar.Name = "chbEliminar"
        Me.chbEliminar.Size = New System.Drawing.Size(151, 19)
        Me.chbEliminar.TabIndex = 2
        Me.chbEliminar.Text = "Eliminar para Capturar"
        Me.chbEliminar.UseVisualStyleBackColor = True
        '
        'RichTextBoxExt2
        '
        Me.RichTextBoxExt2.BackColor = System.Drawing.Color.White
        Me.RichTextBoxExt2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.RichTextBoxExt2.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RichTextBoxExt2.ForeColor = System.Drawing.Color.Black
        Me.RichTextBoxExt2.Location = New System.Drawing.Point(11, 84)
        Me.RichTextBoxExt2.Name = "RichTextBoxExt2"
        Me.RichTextBoxExt2.SelectionAlignment = TextAlign.Center
        Me.RichTextBoxExt2.Size = New System.Drawing.Size(437, 23)
        Me.RichTextBoxExt2.TabIndex = 4
        Me.RichTextBoxExt2.Text = "Existen calificaciones que no han sido PUBLICADAS por el profesor."
        '
        'RichTextBoxExt1
        '
        Me.RichTextBoxExt1.BackColor = System.Drawing.Color.White
        Me.RichTextBoxExt1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.RichTextBoxExt1.Font = New System.Drawing.Font("Arial", 10.5!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RichTextBoxExt1.ForeColor = System.Drawing.Color.Black
        Me.RichTextBoxExt1.Location = New System.Drawing.Point(15, 20)
        Me.RichTextBoxExt1.Name = "RichTextBoxExt1"
        Me.RichTextBoxExt1.ReadOnly = True
        Me.RichTextBoxExt1.SelectionAlignment = TextAlign.Justify
        Me.RichTextBoxExt1.Size = New System.Drawing.Size(431, 47)
        Me.RichTextBoxExt1.TabIndex = 3
        Me.RichTextBoxExt1.Text = "No es posible capturar o modificar las calificaciones para este exámen."
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.chbMostrar)
        Me.GroupBox1.Controls.Add(Me.chbEliminar)
        Me.GroupBox1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.ForeColor = System.Drawing.Color.DarkBlue
        Me.GroupBox1.Location = New System.Drawing.Point(16, 133)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(431, 100)
        Me.GroupBox1.TabIndex = 5
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "¿ Qué desea hacer ?"
        '
        'FPregunta
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(463, 309)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.RichTextBoxExt2)
        Me.Controls.Add(Me.RichTextBoxExt1)
        Me.Controls.Add(Me.b_cancelar)
        Me.Controls.Add(Me.b_aceptar)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.Black
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FPregunta"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Calificaciones sin publicar"
        Me.TopMost = True
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents b_aceptar As System.Windows.Forms.Button
    Friend WithEvents b_cancelar As System.Windows.Forms.Button
    Friend WithEvents chbMostrar As System.Windows.Forms.CheckBox
    Friend WithEvents chbEliminar As System.Windows.Forms.CheckBox
    Friend WithEvents RichTextBoxExt1 As RichTextBoxExt
    Friend WithEvents RichTextBoxExt2 As RichTextBoxExt
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
End Class
