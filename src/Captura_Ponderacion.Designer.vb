<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Captura_Ponderacion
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.b_guardar = New System.Windows.Forms.Button()
        Me.b_cancelar = New System.Windows.Forms.Button()
        Me.lab_materia = New System.Windows.Forms.Label()
        Me.lab_profesor = New System.Windows.Forms.Label()
        Me.lab_horario = New System.Windows.Forms.Label()
        Me.chb_automatica = New System.Windows.Forms.CheckBox()
        Me.chb_pond1 = New System.Windows.Forms.CheckBox()
        Me.tb_pond1 = New System.Windows.Forms.TextBox()
        Me.chb_pond2 = New System.Windows.Forms.CheckBox()
        Me.tb_pond2 = New System.Windows.Forms.TextBox()
        Me.chb_pond3 = New System.Windows.Forms.CheckBox()
        Me.tb_pond3 = New System.Windows.Forms.TextBox()
        Me.chb_pond4 = New System.Windows.Forms.CheckBox()
        Me.tb_pond4 = New System.Windows.Forms.TextBox()
        Me.chb_pond5 = New System.Windows.Forms.CheckBox()
        Me.tb_pond5 = New System.Windows.Forms.TextBox()
        Me.chb_pond6 = New System.Windows.Forms.CheckBox()
        Me.tb_pond6 = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'b_guardar
        '
        Me.b_guardar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.b_guardar.ForeColor = System.Drawing.Color.Blue
        Me.b_guardar.Location = New System.Drawing.Point(225, 260)
        Me.b_guardar.Name = "b_guardar"
        Me.b_guardar.Size = New System.Drawing.Size(60, 27)
        Me.b_guardar.TabIndex = 20
        Me.b_guardar.Text = "Guardar"
        '
        'b_cancelar
        '
        Me.b_cancelar.BackColor = System.Drawing.Color.White
        Me.b_cancelar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.b_cancelar.ForeColor = System.Drawing.Color.Red
        Me.b_cancelar.Location = New System.Drawing.Point(310, 260)
        Me.b_cancelar.Name = "b_cancelar"
        Me.b_cancelar.Size = New System.Drawing.Size(60, 27)
        Me.b_cancelar.TabIndex = 21
        Me.b_cancelar.Text = "Cancelar"
        '
        'lab_materia
        '
        Me.lab_materia.Location = New System.Drawing.Point(9, 9)
        Me.lab_materia.Name = "lab_materia"
        Me.lab_materia.Size = New System.Drawing.Size(373, 15)
        Me.lab_materia.TabIndex = 0
        '
        'lab_profesor
        '
        Me.lab_profesor.Location = New System.Drawing.Point(9, 26)
        Me.lab_profesor.Name = "lab_profesor"
        Me.lab_profesor.Size = New System.Drawing.Size(260, 15)
        Me.lab_profesor.TabIndex = 0
        '
        'lab_horario
        '
        Me.lab_horario.Location = New System.Drawing.Point(280, 26)
        Me.lab_horario.Name = "lab_horario"
        Me.lab_horario.Size = New System.Drawing.Size(100, 15)
        Me.lab_horario.TabIndex = 0
        '
        'chb_automatica
        '
        Me.chb_automatica.AutoSize = True
        Me.chb_automatica.Location = New System.Drawing.Point(40, 46)
        Me.chb_automatica.Name = "chb_automatica"
        Me.chb_automatica.Size = New System.Drawing.Size(200, 19)
        Me.chb_automatica.TabIndex = 1
        Me.chb_automatica.Text = "Ponderación automática (partes iguales)"
        '
        'chb_pond1
        '
        Me.chb_pond1.AutoSize = True
        Me.chb_pond1.Location = New System.Drawing.Point(40, 70)
        Me.chb_pond1.Name = "chb_pond1"
        Me.chb_pond1.Size = New System.Drawing.Size(70, 19)
        Me.chb_pond1.TabIndex = 2
        Me.chb_pond1.Text = "Parcial 1"
        Me.chb_pond1.Visible = False
        '
        'tb_pond1
        '
        Me.tb_pond1.Location = New System.Drawing.Point(150, 70)
        Me.tb_pond1.MaxLength = 5
        Me.tb_pond1.Name = "tb_pond1"
        Me.tb_pond1.Size = New System.Drawing.Size(60, 20)
        Me.tb_pond1.TabIndex = 3
        Me.tb_pond1.Visible = False
        '
        'chb_pond2
        '
        Me.chb_pond2.AutoSize = True
        Me.chb_pond2.Location = New System.Drawing.Point(40, 96)
        Me.chb_pond2.Name = "chb_pond2"
        Me.chb_pond2.Size = New System.Drawing.Size(70, 19)
        Me.chb_pond2.TabIndex = 4
        Me.chb_pond2.Text = "Parcial 2"
        Me.chb_pond2.Visible = False
        '
        'tb_pond2
        '
        Me.tb_pond2.Location = New System.Drawing.Point(150, 96)
        Me.tb_pond2.MaxLength = 5
        Me.tb_pond2.Name = "tb_pond2"
        Me.tb_pond2.Size = New System.Drawing.Size(60, 20)
        Me.tb_pond2.TabIndex = 5
        Me.tb_pond2.Visible = False
        '
        'chb_pond3
        '
        Me.chb_pond3.AutoSize = True
        Me.chb_pond3.Location = New System.Drawing.Point(40, 122)
        Me.chb_pond3.Name = "chb_pond3"
        Me.chb_pond3.Size = New System.Drawing.Size(70, 19)
        Me.chb_pond3.TabIndex = 6
        Me.chb_pond3.Text = "Parcial 3"
        Me.chb_pond3.Visible = False
        '
        'tb_pond3
        '
        Me.tb_pond3.Location = New System.Drawing.Point(150, 122)
        Me.tb_pond3.MaxLength = 5
        Me.tb_pond3.Name = "tb_pond3"
        Me.tb_pond3.Size = New System.Drawing.Size(60, 20)
        Me.tb_pond3.TabIndex = 7
        Me.tb_pond3.Visible = False
        '
        'chb_pond4
        '
        Me.chb_pond4.AutoSize = True
        Me.chb_pond4.Location = New System.Drawing.Point(40, 148)
        Me.chb_pond4.Name = "chb_pond4"
        Me.chb_pond4.Size = New System.Drawing.Size(70, 19)
        Me.chb_pond4.TabIndex = 8
        Me.chb_pond4.Text = "Parcial 4"
        Me.chb_pond4.Visible = False
        '
        'tb_pond4
        '
        Me.tb_pond4.Location = New System.Drawing.Point(150, 148)
        Me.tb_pond4.MaxLength = 5
        Me.tb_pond4.Name = "tb_pond4"
        Me.tb_pond4.Size = New System.Drawing.Size(60, 20)
        Me.tb_pond4.TabIndex = 9
        Me.tb_pond4.Visible = False
        '
        'chb_pond5
        '
        Me.chb_pond5.AutoSize = True
        Me.chb_pond5.Location = New System.Drawing.Point(40, 174)
        Me.chb_pond5.Name = "chb_pond5"
        Me.chb_pond5.Size = New System.Drawing.Size(70, 19)
        Me.chb_pond5.TabIndex = 10
        Me.chb_pond5.Text = "Parcial 5"
        Me.chb_pond5.Visible = False
        '
        'tb_pond5
        '
        Me.tb_pond5.Location = New System.Drawing.Point(150, 174)
        Me.tb_pond5.MaxLength = 5
        Me.tb_pond5.Name = "tb_pond5"
        Me.tb_pond5.Size = New System.Drawing.Size(60, 20)
        Me.tb_pond5.TabIndex = 11
        Me.tb_pond5.Visible = False
        '
        'chb_pond6
        '
        Me.chb_pond6.AutoSize = True
        Me.chb_pond6.Location = New System.Drawing.Point(40, 200)
        Me.chb_pond6.Name = "chb_pond6"
        Me.chb_pond6.Size = New System.Drawing.Size(70, 19)
        Me.chb_pond6.TabIndex = 12
        Me.chb_pond6.Text = "Parcial 6"
        Me.chb_pond6.Visible = False
        '
        'tb_pond6
        '
        Me.tb_pond6.Location = New System.Drawing.Point(150, 200)
        Me.tb_pond6.MaxLength = 5
        Me.tb_pond6.Name = "tb_pond6"
        Me.tb_pond6.Size = New System.Drawing.Size(60, 20)
        Me.tb_pond6.TabIndex = 13
        Me.tb_pond6.Visible = False
        '
        'Captura_Ponderacion
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(394, 298)
        Me.ControlBox = False
        Me.Controls.Add(Me.chb_pond1)
        Me.Controls.Add(Me.tb_pond1)
        Me.Controls.Add(Me.chb_pond2)
        Me.Controls.Add(Me.tb_pond2)
        Me.Controls.Add(Me.chb_pond3)
        Me.Controls.Add(Me.tb_pond3)
        Me.Controls.Add(Me.chb_pond4)
        Me.Controls.Add(Me.tb_pond4)
        Me.Controls.Add(Me.chb_pond5)
        Me.Controls.Add(Me.tb_pond5)
        Me.Controls.Add(Me.chb_pond6)
        Me.Controls.Add(Me.tb_pond6)
        Me.Controls.Add(Me.chb_automatica)
        Me.Controls.Add(Me.lab_horario)
        Me.Controls.Add(Me.lab_profesor)
        Me.Controls.Add(Me.lab_materia)
        Me.Controls.Add(Me.b_cancelar)
        Me.Controls.Add(Me.b_guardar)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Captura_Ponderacion"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Ponderación por parcial"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents b_guardar As System.Windows.Forms.Button
    Friend WithEvents b_cancelar As System.Windows.Forms.Button
    Friend WithEvents lab_materia As System.Windows.Forms.Label
    Friend WithEvents lab_profesor As System.Windows.Forms.Label
    Friend WithEvents lab_horario As System.Windows.Forms.Label
    Friend WithEvents chb_automatica As System.Windows.Forms.CheckBox
    Friend WithEvents chb_pond1 As System.Windows.Forms.CheckBox
    Friend WithEvents tb_pond1 As System.Windows.Forms.TextBox
    Friend WithEvents chb_pond2 As System.Windows.Forms.CheckBox
    Friend WithEvents tb_pond2 As System.Windows.Forms.TextBox
    Friend WithEvents chb_pond3 As System.Windows.Forms.CheckBox
    Friend WithEvents tb_pond3 As System.Windows.Forms.TextBox
    Friend WithEvents chb_pond4 As System.Windows.Forms.CheckBox
    Friend WithEvents tb_pond4 As System.Windows.Forms.TextBox
    Friend WithEvents chb_pond5 As System.Windows.Forms.CheckBox
    Friend WithEvents tb_pond5 As System.Windows.Forms.TextBox
    Friend WithEvents chb_pond6 As System.Windows.Forms.CheckBox
    Friend WithEvents tb_pond6 As System.Windows.Forms.TextBox
End Class
