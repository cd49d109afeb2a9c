Partial Class FCapturaCalificaciones_Laboratorio
    Inherits System.Windows.Forms.Form

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FCapturaCalificaciones_Laboratorio))
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.gb_calcular = New System.Windows.Forms.GroupBox
        Me.b_calcular = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.b_guardar = New System.Windows.Forms.Button
        Me.lab_no_acta = New System.Windows.Forms.Label
        Me.chb_no_acta = New System.Windows.Forms.CheckBox
        Me.tb_no_acta = New System.Windows.Forms.TextBox
        Me.lab_fecha_aplicacion = New System.Windows.Forms.Label
        Me.dtp_fecha_entrega = New System.Windows.Forms.DateTimePicker
        Me.lab_fecha_entrega = New System.Windows.Forms.Label
        Me.dtp_fecha_aplicacion = New System.Windows.Forms.DateTimePicker
        Me.gb_no_clases = New System.Windows.Forms.GroupBox
        Me.lab_no_clases = New System.Windows.Forms.Label
        Me.chb_no_faltas = New System.Windows.Forms.CheckBox
        Me.tb_no_clases = New System.Windows.Forms.TextBox
        Me.lab_profesor = New System.Windows.Forms.Label
        Me.lab_horario = New System.Windows.Forms.Label
        Me.lab_materia = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.lab_guardando = New System.Windows.Forms.Label
        Me.dgv_datos = New System.Windows.Forms.DataGridView
        Me.b_cancelar = New System.Windows.Forms.Button
        Me.b_salir = New System.Windows.Forms.Button
        Me.tb_errores = New System.Windows.Forms.TextBox
        Me.lab_errores = New System.Windows.Forms.Label
        Me.lab_titulo = New System.Windows.Forms.Label
        Me.pb_logotipo = New System.Windows.Forms.PictureBox
        Me.TbPonderacion = New System.Windows.Forms.TextBox
        Me.b_ver_parciales = New System.Windows.Forms.Button
        Me.b_CambiarPonderacion = New System.Windows.Forms.Button
        Me.bRecalcular = New System.Windows.Forms.Button
        Me.Panel1.SuspendLayout()
        Me.gb_calcular.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.gb_no_clases.SuspendLayout()
        CType(Me.dgv_datos, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb_logotipo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(198, Byte), Integer), CType(CType(213, Byte), Integer), CType(CType(232, Byte), Integer))
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.b_CambiarPonderacion)
        Me.Panel1.Controls.Add(Me.bRecalcular)
        Me.Panel1.Controls.Add(Me.gb_calcular)
        Me.Panel1.Controls.Add(Me.GroupBox1)
        Me.Panel1.Controls.Add(Me.lab_no_acta)
        Me.Panel1.Controls.Add(Me.chb_no_acta)
        Me.Panel1.Controls.Add(Me.tb_no_acta)
        Me.Panel1.Controls.Add(Me.lab_fecha_aplicacion)
        Me.Panel1.Controls.Add(Me.dtp_fecha_entrega)
        Me.Panel1.Controls.Add(Me.lab_fecha_entrega)
        Me.Panel1.Controls.Add(Me.dtp_fecha_aplicacion)
        Me.Panel1.Controls.Add(Me.gb_no_clases)
        Me.Panel1.Controls.Add(Me.lab_profesor)
        Me.Panel1.Controls.Add(Me.lab_horario)
        Me.Panel1.Controls.Add(Me.lab_materia)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.lab_guardando)
        Me.Panel1.Controls.Add(Me.dgv_datos)
        Me.Panel1.Location = New System.Drawing.Point(34, 123)
        Me.Panel1.MaximumSize = New System.Drawing.Size(1149, 647)
        Me.Panel1.MinimumSize = New System.Drawing.Size(1149, 647)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1149, 647)
        Me.Panel1.TabIndex = 1
        '
        'gb_calcular
        '
        Me.gb_calcular.BackColor = System.Drawing.Color.FromArgb(CType(CType(198, Byte), Integer), CType(CType(213, Byte), Integer), CType(CType(232, Byte), Integer))
        Me.gb_calcular.Controls.Add(Me.b_calcular)
        Me.gb_calcular.Location = New System.Drawing.Point(912, 546)
        Me.gb_calcular.Name = "gb_calcular"
        Me.gb_calcular.Size = New System.Drawing.Size(105, 79)
        Me.gb_calcular.TabIndex = 18
        Me.gb_calcular.TabStop = False
        Me.gb_calcular.Text = "Calcular"
        Me.gb_calcular.Visible = False
        '
        'b_calcular
        '
        Me.b_calcular.BackColor = System.Drawing.Color.White
        Me.b_calcular.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.b_calcular.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.b_calcular.ForeColor = System.Drawing.Color.Green
        Me.b_calcular.Location = New System.Drawing.Point(16, 22)
        Me.b_calcular.Name = "b_calcular"
        Me.b_calcular.Size = New System.Drawing.Size(74, 41)
        Me.b_calcular.TabIndex = 2
        Me.b_calcular.Text = "Promedio"
        Me.b_calcular.UseVisualStyleBackColor = False
        Me.b_calcular.Visible = False
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.FromArgb(CType(CType(198, Byte), Integer), CType(CType(213, Byte), Integer), CType(CType(232, Byte), Integer))
        Me.GroupBox1.Controls.Add(Me.b_guardar)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(1018, 546)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(105, 79)
        Me.GroupBox1.TabIndex = 17
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Guardar"
        '
        'b_guardar
        '
        Me.b_guardar.BackColor = System.Drawing.Color.White
        Me.b_guardar.Enabled = False
        Me.b_guardar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.b_guardar.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.b_guardar.ForeColor = System.Drawing.Color.Blue
        Me.b_guardar.Location = New System.Drawing.Point(15, 22)
        Me.b_guardar.Name = "b_guardar"
        Me.b_guardar.Size = New System.Drawing.Size(74, 41)
        Me.b_guardar.TabIndex = 2
        Me.b_guardar.Text = "Ordinario"
        Me.b_guardar.UseVisualStyleBackColor = False
        '
        'lab_no_acta
        '
        Me.lab_no_acta.Location = New System.Drawing.Point(362, 581)
        Me.lab_no_acta.Name = "lab_no_acta"
        Me.lab_no_acta.Size = New System.Drawing.Size(88, 18)
        Me.lab_no_acta.TabIndex = 16
        Me.lab_no_acta.Text = "Número de acta"
        Me.lab_no_acta.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'chb_no_acta
        '
        Me.chb_no_acta.AutoSize = True
        Me.chb_no_acta.Location = New System.Drawing.Point(456, 585)
        Me.chb_no_acta.Name = "chb_no_acta"
        Me.chb_no_acta.Size = New System.Drawing.Size(15, 14)
        Me.chb_no_acta.TabIndex = 15
        Me.chb_no_acta.UseVisualStyleBackColor = True
        '
        'tb_no_acta
        '
        Me.tb_no_acta.BackColor = System.Drawing.Color.White
        Me.tb_no_acta.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tb_no_acta.ForeColor = System.Drawing.Color.Blue
        Me.tb_no_acta.Location = New System.Drawing.Point(484, 581)
        Me.tb_no_acta.MaxLength = 6
        Me.tb_no_acta.Name = "tb_no_acta"
        Me.tb_no_acta.Size = New System.Drawing.Size(64, 21)
        Me.tb_no_acta.TabIndex = 14
        Me.tb_no_acta.Visible = False
        '
        'lab_fecha_aplicacion
        '
        Me.lab_fecha_aplicacion.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab_fecha_aplicacion.Location = New System.Drawing.Point(570, 560)
        Me.lab_fecha_aplicacion.Name = "lab_fecha_aplicacion"
        Me.lab_fecha_aplicacion.Size = New System.Drawing.Size(202, 24)
        Me.lab_fecha_aplicacion.TabIndex = 10
        Me.lab_fecha_aplicacion.Text = "Fecha de la aplicación del examen"
        Me.lab_fecha_aplicacion.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dtp_fecha_entrega
        '
        Me.dtp_fecha_entrega.CalendarForeColor = System.Drawing.Color.Blue
        Me.dtp_fecha_entrega.CalendarMonthBackground = System.Drawing.Color.White
        Me.dtp_fecha_entrega.CalendarTitleBackColor = System.Drawing.Color.DarkTurquoise
        Me.dtp_fecha_entrega.CalendarTitleForeColor = System.Drawing.Color.Black
        Me.dtp_fecha_entrega.CalendarTrailingForeColor = System.Drawing.Color.Gray
        Me.dtp_fecha_entrega.Checked = False
        Me.dtp_fecha_entrega.CustomFormat = "dd/MM/yyyyyy"
        Me.dtp_fecha_entrega.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtp_fecha_entrega.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtp_fecha_entrega.Location = New System.Drawing.Point(778, 598)
        Me.dtp_fecha_entrega.MinDate = New Date(2000, 1, 1, 0, 0, 0, 0)
        Me.dtp_fecha_entrega.Name = "dtp_fecha_entrega"
        Me.dtp_fecha_entrega.ShowCheckBox = True
        Me.dtp_fecha_entrega.Size = New System.Drawing.Size(105, 21)
        Me.dtp_fecha_entrega.TabIndex = 12
        '
        'lab_fecha_entrega
        '
        Me.lab_fecha_entrega.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab_fecha_entrega.Location = New System.Drawing.Point(570, 598)
        Me.lab_fecha_entrega.Name = "lab_fecha_entrega"
        Me.lab_fecha_entrega.Size = New System.Drawing.Size(202, 21)
        Me.lab_fecha_entrega.TabIndex = 11
        Me.lab_fecha_entrega.Text = "Fecha de entrega de calificaciones"
        Me.lab_fecha_entrega.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dtp_fecha_aplicacion
        '
        Me.dtp_fecha_aplicacion.CalendarForeColor = System.Drawing.Color.Blue
        Me.dtp_fecha_aplicacion.CalendarMonthBackground = System.Drawing.Color.White
        Me.dtp_fecha_aplicacion.CalendarTitleBackColor = System.Drawing.Color.DarkTurquoise
        Me.dtp_fecha_aplicacion.CalendarTitleForeColor = System.Drawing.Color.Black
        Me.dtp_fecha_aplicacion.CalendarTrailingForeColor = System.Drawing.Color.Gray
        Me.dtp_fecha_aplicacion.Checked = False
        Me.dtp_fecha_aplicacion.CustomFormat = "dd/MM/yyyyyy"
        Me.dtp_fecha_aplicacion.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtp_fecha_aplicacion.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtp_fecha_aplicacion.Location = New System.Drawing.Point(778, 563)
        Me.dtp_fecha_aplicacion.MinDate = New Date(2000, 1, 1, 0, 0, 0, 0)
        Me.dtp_fecha_aplicacion.Name = "dtp_fecha_aplicacion"
        Me.dtp_fecha_aplicacion.ShowCheckBox = True
        Me.dtp_fecha_aplicacion.Size = New System.Drawing.Size(105, 21)
        Me.dtp_fecha_aplicacion.TabIndex = 13
        '
        'gb_no_clases
        '
        Me.gb_no_clases.Controls.Add(Me.lab_no_clases)
        Me.gb_no_clases.Controls.Add(Me.chb_no_faltas)
        Me.gb_no_clases.Controls.Add(Me.tb_no_clases)
        Me.gb_no_clases.Enabled = False
        Me.gb_no_clases.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gb_no_clases.Location = New System.Drawing.Point(193, 546)
        Me.gb_no_clases.Name = "gb_no_clases"
        Me.gb_no_clases.Size = New System.Drawing.Size(133, 79)
        Me.gb_no_clases.TabIndex = 9
        Me.gb_no_clases.TabStop = False
        Me.gb_no_clases.Text = "Número de Clases"
        '
        'lab_no_clases
        '
        Me.lab_no_clases.AutoSize = True
        Me.lab_no_clases.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab_no_clases.Location = New System.Drawing.Point(74, 39)
        Me.lab_no_clases.Name = "lab_no_clases"
        Me.lab_no_clases.Size = New System.Drawing.Size(45, 15)
        Me.lab_no_clases.TabIndex = 0
        Me.lab_no_clases.Text = "Parcial"
        Me.lab_no_clases.Visible = False
        '
        'chb_no_faltas
        '
        Me.chb_no_faltas.AutoSize = True
        Me.chb_no_faltas.Enabled = False
        Me.chb_no_faltas.Location = New System.Drawing.Point(14, 40)
        Me.chb_no_faltas.Name = "chb_no_faltas"
        Me.chb_no_faltas.Size = New System.Drawing.Size(15, 14)
        Me.chb_no_faltas.TabIndex = 0
        Me.chb_no_faltas.UseVisualStyleBackColor = True
        Me.chb_no_faltas.Visible = False
        '
        'tb_no_clases
        '
        Me.tb_no_clases.BackColor = System.Drawing.Color.White
        Me.tb_no_clases.Enabled = False
        Me.tb_no_clases.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tb_no_clases.ForeColor = System.Drawing.Color.Blue
        Me.tb_no_clases.Location = New System.Drawing.Point(32, 37)
        Me.tb_no_clases.MaxLength = 3
        Me.tb_no_clases.Name = "tb_no_clases"
        Me.tb_no_clases.Size = New System.Drawing.Size(40, 21)
        Me.tb_no_clases.TabIndex = 0
        Me.tb_no_clases.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.tb_no_clases.Visible = False
        '
        'lab_profesor
        '
        Me.lab_profesor.BackColor = System.Drawing.Color.LightSteelBlue
        Me.lab_profesor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lab_profesor.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab_profesor.Location = New System.Drawing.Point(105, 40)
        Me.lab_profesor.Name = "lab_profesor"
        Me.lab_profesor.Size = New System.Drawing.Size(543, 22)
        Me.lab_profesor.TabIndex = 0
        Me.lab_profesor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lab_horario
        '
        Me.lab_horario.BackColor = System.Drawing.Color.LightSteelBlue
        Me.lab_horario.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lab_horario.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab_horario.Location = New System.Drawing.Point(724, 14)
        Me.lab_horario.Name = "lab_horario"
        Me.lab_horario.Size = New System.Drawing.Size(363, 48)
        Me.lab_horario.TabIndex = 0
        '
        'lab_materia
        '
        Me.lab_materia.BackColor = System.Drawing.Color.LightSteelBlue
        Me.lab_materia.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lab_materia.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab_materia.Location = New System.Drawing.Point(105, 14)
        Me.lab_materia.Name = "lab_materia"
        Me.lab_materia.Size = New System.Drawing.Size(543, 22)
        Me.lab_materia.TabIndex = 0
        Me.lab_materia.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(674, 16)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(48, 15)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "Horario"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(48, 43)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(54, 15)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Profesor"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(55, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(47, 15)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Materia"
        '
        'lab_guardando
        '
        Me.lab_guardando.BackColor = System.Drawing.Color.White
        Me.lab_guardando.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.lab_guardando.ForeColor = System.Drawing.Color.Blue
        Me.lab_guardando.Location = New System.Drawing.Point(28, 90)
        Me.lab_guardando.Name = "lab_guardando"
        Me.lab_guardando.Size = New System.Drawing.Size(1093, 446)
        Me.lab_guardando.TabIndex = 0
        Me.lab_guardando.Text = "Actualizando calificaciones espere . . . "
        Me.lab_guardando.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lab_guardando.Visible = False
        '
        'dgv_datos
        '
        Me.dgv_datos.AllowUserToAddRows = False
        Me.dgv_datos.AllowUserToDeleteRows = False
        Me.dgv_datos.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(198, Byte), Integer), CType(CType(213, Byte), Integer), CType(CType(232, Byte), Integer))
        Me.dgv_datos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv_datos.Location = New System.Drawing.Point(28, 75)
        Me.dgv_datos.Name = "dgv_datos"
        Me.dgv_datos.Size = New System.Drawing.Size(1093, 461)
        Me.dgv_datos.TabIndex = 0
        '
        'b_cancelar
        '
        Me.b_cancelar.BackColor = System.Drawing.Color.White
        Me.b_cancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.b_cancelar.Enabled = False
        Me.b_cancelar.Font = New System.Drawing.Font("Arial", 9.0!)
        Me.b_cancelar.ForeColor = System.Drawing.Color.Red
        Me.b_cancelar.Location = New System.Drawing.Point(900, 786)
        Me.b_cancelar.Name = "b_cancelar"
        Me.b_cancelar.Size = New System.Drawing.Size(81, 27)
        Me.b_cancelar.TabIndex = 2
        Me.b_cancelar.Text = "Cancelar"
        Me.b_cancelar.UseVisualStyleBackColor = False
        Me.b_cancelar.Visible = False
        '
        'b_salir
        '
        Me.b_salir.BackColor = System.Drawing.Color.White
        Me.b_salir.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.b_salir.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.b_salir.Font = New System.Drawing.Font("Arial", 8.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.b_salir.ForeColor = System.Drawing.Color.Red
        Me.b_salir.Location = New System.Drawing.Point(1083, 808)
        Me.b_salir.Name = "b_salir"
        Me.b_salir.Size = New System.Drawing.Size(69, 41)
        Me.b_salir.TabIndex = 8
        Me.b_salir.Text = "Salir"
        Me.b_salir.UseVisualStyleBackColor = False
        '
        'tb_errores
        '
        Me.tb_errores.BackColor = System.Drawing.Color.White
        Me.tb_errores.ForeColor = System.Drawing.Color.Black
        Me.tb_errores.Location = New System.Drawing.Point(324, 781)
        Me.tb_errores.Multiline = True
        Me.tb_errores.Name = "tb_errores"
        Me.tb_errores.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tb_errores.Size = New System.Drawing.Size(569, 40)
        Me.tb_errores.TabIndex = 9
        '
        'lab_errores
        '
        Me.lab_errores.BackColor = System.Drawing.Color.Transparent
        Me.lab_errores.Location = New System.Drawing.Point(227, 777)
        Me.lab_errores.Name = "lab_errores"
        Me.lab_errores.Size = New System.Drawing.Size(93, 46)
        Me.lab_errores.TabIndex = 10
        Me.lab_errores.Text = "Calificaciones NO Insertadas"
        Me.lab_errores.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lab_errores.Visible = False
        '
        'lab_titulo
        '
        Me.lab_titulo.AutoSize = True
        Me.lab_titulo.BackColor = System.Drawing.Color.Transparent
        Me.lab_titulo.Font = New System.Drawing.Font("Arial", 21.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lab_titulo.Location = New System.Drawing.Point(324, 18)
        Me.lab_titulo.Name = "lab_titulo"
        Me.lab_titulo.Size = New System.Drawing.Size(569, 32)
        Me.lab_titulo.TabIndex = 12
        Me.lab_titulo.Text = "Listas de Asistencia, Captura y Actas Finales"
        '
        'pb_logotipo
        '
        Me.pb_logotipo.BackColor = System.Drawing.Color.Transparent
        Me.pb_logotipo.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.pb_logotipo.Location = New System.Drawing.Point(1093, 15)
        Me.pb_logotipo.Margin = New System.Windows.Forms.Padding(2)
        Me.pb_logotipo.Name = "pb_logotipo"
        Me.pb_logotipo.Padding = New System.Windows.Forms.Padding(1)
        Me.pb_logotipo.Size = New System.Drawing.Size(78, 87)
        Me.pb_logotipo.TabIndex = 13
        Me.pb_logotipo.TabStop = False
        '
        'TbPonderacion
        '
        Me.TbPonderacion.Location = New System.Drawing.Point(927, 849)
        Me.TbPonderacion.Name = "TbPonderacion"
        Me.TbPonderacion.Size = New System.Drawing.Size(22, 20)
        Me.TbPonderacion.TabIndex = 14
        Me.TbPonderacion.Visible = False
        '
        'b_ver_parciales
        '
        Me.b_ver_parciales.BackColor = System.Drawing.Color.White
        Me.b_ver_parciales.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.b_ver_parciales.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.b_ver_parciales.ForeColor = System.Drawing.Color.Blue
        Me.b_ver_parciales.Location = New System.Drawing.Point(56, 808)
        Me.b_ver_parciales.Name = "b_ver_parciales"
        Me.b_ver_parciales.Size = New System.Drawing.Size(69, 41)
        Me.b_ver_parciales.TabIndex = 11
        Me.b_ver_parciales.Text = "Ver Parciales"
        Me.b_ver_parciales.UseVisualStyleBackColor = False
        Me.b_ver_parciales.Visible = False
        '
        'b_CambiarPonderacion
        '
        Me.b_CambiarPonderacion.BackColor = System.Drawing.Color.White
        Me.b_CambiarPonderacion.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.b_CambiarPonderacion.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.b_CambiarPonderacion.ForeColor = System.Drawing.Color.Orange
        Me.b_CambiarPonderacion.Location = New System.Drawing.Point(28, 568)
        Me.b_CambiarPonderacion.Name = "b_CambiarPonderacion"
        Me.b_CambiarPonderacion.Size = New System.Drawing.Size(74, 41)
        Me.b_CambiarPonderacion.TabIndex = 2
        Me.b_CambiarPonderacion.Text = "Corregir Ponderacion"
        Me.b_CambiarPonderacion.UseVisualStyleBackColor = False
        Me.b_CambiarPonderacion.Visible = False
        '
        'bRecalcular
        '
        Me.bRecalcular.BackColor = System.Drawing.Color.White
        Me.bRecalcular.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.bRecalcular.Font = New System.Drawing.Font("Arial Narrow", 8.0!)
        Me.bRecalcular.ForeColor = System.Drawing.Color.Orange
        Me.bRecalcular.Location = New System.Drawing.Point(28, 567)
        Me.bRecalcular.Name = "bRecalcular"
        Me.bRecalcular.Size = New System.Drawing.Size(74, 41)
        Me.bRecalcular.TabIndex = 2
        Me.bRecalcular.Text = "Recalcular Calificaciones"
        Me.bRecalcular.UseVisualStyleBackColor = False
        Me.bRecalcular.Visible = False
        '
        'FCapturaCalificaciones_Laboratorio
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoScroll = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(1206, 881)
        Me.Controls.Add(Me.TbPonderacion)
        Me.Controls.Add(Me.pb_logotipo)
        Me.Controls.Add(Me.lab_titulo)
        Me.Controls.Add(Me.b_ver_parciales)
        Me.Controls.Add(Me.lab_errores)
        Me.Controls.Add(Me.tb_errores)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.b_salir)
        Me.Controls.Add(Me.b_cancelar)
        Me.ForeColor = System.Drawing.Color.Black
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(1222, 920)
        Me.MinimumSize = New System.Drawing.Size(1222, 920)
        Me.Name = "FCapturaCalificaciones_Laboratorio"
        Me.Opacity = 0
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Captura de Calificaciones"
        Me.TopMost = True
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.gb_calcular.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.gb_no_clases.ResumeLayout(False)
        Me.gb_no_clases.PerformLayout()
        CType(Me.dgv_datos, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb_logotipo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
