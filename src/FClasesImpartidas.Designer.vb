<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FClasesImpartidas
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
        Me.b_aceptar = New System.Windows.Forms.Button()
        Me.b_cancelar = New System.Windows.Forms.Button()
        Me.lab_texto_arriba = New System.Windows.Forms.Label()
        Me.tb_no_clases = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'b_aceptar
        '
        Me.b_aceptar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.b_aceptar.ForeColor = System.Drawing.Color.Blue
        Me.b_aceptar.Location = New System.Drawing.Point(225, 100)
        Me.b_aceptar.Name = "b_aceptar"
        Me.b_aceptar.Size = New System.Drawing.Size(60, 27)
        Me.b_aceptar.TabIndex = 2
        Me.b_aceptar.Text = "Aceptar"
        '
        'b_cancelar
        '
        Me.b_cancelar.BackColor = System.Drawing.Color.White
        Me.b_cancelar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.b_cancelar.ForeColor = System.Drawing.Color.Red
        Me.b_cancelar.Location = New System.Drawing.Point(310, 100)
        Me.b_cancelar.Name = "b_cancelar"
        Me.b_cancelar.Size = New System.Drawing.Size(60, 27)
        Me.b_cancelar.TabIndex = 3
        Me.b_cancelar.Text = "Cancelar"
        '
        'lab_texto_arriba
        '
        Me.lab_texto_arriba.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab_texto_arriba.Location = New System.Drawing.Point(9, 13)
        Me.lab_texto_arriba.Name = "lab_texto_arriba"
        Me.lab_texto_arriba.Size = New System.Drawing.Size(373, 40)
        Me.lab_texto_arriba.TabIndex = 0
        Me.lab_texto_arriba.Text = "Número de clases impartidas en el parcial"
        '
        'tb_no_clases
        '
        Me.tb_no_clases.Location = New System.Drawing.Point(160, 60)
        Me.tb_no_clases.MaxLength = 3
        Me.tb_no_clases.Name = "tb_no_clases"
        Me.tb_no_clases.Size = New System.Drawing.Size(60, 20)
        Me.tb_no_clases.TabIndex = 1
        '
        'FClasesImpartidas
        '
        Me.AcceptButton = Me.b_aceptar
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(394, 138)
        Me.ControlBox = False
        Me.Controls.Add(Me.tb_no_clases)
        Me.Controls.Add(Me.b_cancelar)
        Me.Controls.Add(Me.b_aceptar)
        Me.Controls.Add(Me.lab_texto_arriba)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FClasesImpartidas"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Clases impartidas"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents b_aceptar As System.Windows.Forms.Button
    Friend WithEvents b_cancelar As System.Windows.Forms.Button
    Friend WithEvents lab_texto_arriba As System.Windows.Forms.Label
    Friend WithEvents tb_no_clases As System.Windows.Forms.TextBox
End Class
