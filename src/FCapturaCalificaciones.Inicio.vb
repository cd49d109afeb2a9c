' Sets up the grade-capture form for one subject and group, and colours or locks students in the
' grid according to their payment records. Both constructors fill the shared state (cycle, period,
' subject, group, exam type, number of partials, faculty, edit cursor) that key handling and
' validation read later. The full constructor also sets which panels and buttons are shown from
' the ordinario flag, exam type, weighting case, faculty and subject name. The payment helpers
' match each grid row's column 1 value against the clave_unica column of the ALUMNOSPAGO table in
' a DataSet passed in by the caller. Keystrokes go to Codigo_ProcessCmdKey, with the edit cursor
' and flags passed in.
Imports System.Data
Imports ComunesCalif.Comunes
Imports System.Drawing

Partial Public Class FCapturaCalificaciones
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Starts at SALIDA.NO.
    ''' </summary>
    Private salirr As SALIDA = SALIDA.NO
    ''' <summary>
    ''' Shared helper instance, passed to Codigo_ProcessCmdKey and used by the constructor's
    ''' ValidaCarreras_DERECHO_2019 check.
    ''' </summary>
    Private OBJ_COMUNES_CALIF As New ComunesCalif.Comunes
    'esto es el lvl de la materia en el kardex: bajo medio alto
    'campos e la consulat para calcular 1 a 1 las claificaciones
    Private BanderaInicioChecar As Boolean = False
    'para ver si puede capturar en su area

    Private obj_estado_programa As ESTADO_PROGRAMA = ESTADO_PROGRAMA.LEGAL

    ''' <summary>
    ''' Passed to Codigo_ProcessCmdKey on every keystroke.
    ''' </summary>
    Private bandera_es_servicio_social As Boolean = False

    Private faltanParciales As Boolean = False

    'CASOS ESPECIALES DE PRUEBAS
    Private esta_escrito_sd As Boolean = False
    Private habilito_modificar As Boolean = False

    ''' <summary>
    ''' Parameterless constructor that loads a fixed subject, group, cycle and labels, so the form
    ''' can open without a caller supplying them.
    ''' </summary>
    Public Sub New()
        ' Llamada necesaria para el Diseñador.
        InitializeComponent()

        clave_ciclo_escolar = "2011-2012"
        periodo = "S1"

        clave_materia = "1230"
        clave_grupo = "002"
        rpe_profesor = "0"

        nivel_materia = 2
        captura_calificacion = "CONOCIDO"
        obj_tipo_examen = 1

        lab_materia.Text = "NADA"
        lab_materia.Refresh()

        lab_profesor.Text = "NOC"
        lab_profesor.Refresh()

        lab_horario.Text = "3-4"
        lab_horario.Refresh()

        ' With 4 partials the branch below gives sumar_indice_examenes = 4 - 3 = 1. With 3 or
        ' fewer it stays 0.
        parcialesxmateria = 4
        facultad = "015"

        If parcialesxmateria > 3 Then
            sumar_indice_examenes = CShort(parcialesxmateria - 3)
        Else
            sumar_indice_examenes = 0
        End If
        ' The editable column index comes from the partial count and exam type, and is computed
        ' after both are set.
        columna_activa_habilitada = Regresa_ColumnaxTipoExamen(parcialesxmateria, obj_tipo_examen, ordinario, False)

        ' Clears the edit cursor (row and column) and the change flags, so the first keystroke
        ' starts from a known state.
        no_clases_p1 = 0
        col_modificando = 0
        ren_modificando = 0
        no_clases_impartidas = 0
        modifico = False
        mostrar_dialogo = True
        iniciar_validacion = False
        ' Only one cell can be selected, which keeps the single row and column cursor consistent
        ' with the grid.
        dgv_datos.MultiSelect = False

        ' Cancel and save start disabled because modifico is False at this point.
        b_cancelar.Enabled = False
        b_cancelar.Refresh()

        b_guardar.Enabled = False
        b_guardar.Refresh()

        sqlconexion = New System.Data.SqlClient.SqlConnection(My.Settings.conexion.ToString)
    End Sub

    ''' <summary>
    ''' Adjusts controls for the capture mode. Partial capture enables the no-faltas checkbox and
    ''' class-count group, hides the calculate group and labels the save button with the partial
    ''' number. Ordinario capture hides the class-count group, and also hides calculate and
    ''' view-partials when the subject is social service.
    ''' </summary>
    Private Sub Habilita_Controles_Parciales(ByVal ordinario As Boolean, ByVal nombreMateria As String)
        If Not ordinario Then
            chb_no_faltas.Enabled = True
            chb_no_faltas.Refresh()

            gb_no_clases.Enabled = True
            gb_calcular.Visible = False

            ' With obj_tipo_examen = 2 the caption becomes "Guardar 2do. Parcial".
            b_guardar.Text = "Guardar " & obj_tipo_examen.ToString & Me.Regresa_Lugar_Examen(obj_tipo_examen) & " Parcial"

        Else
            gb_no_clases.Visible = False
            gb_no_clases.Refresh()

            ' ToUpper makes the social-service match case-insensitive.
            If nombreMateria.ToUpper.Contains("SERVICIO SOCIAL") Then
                gb_calcular.Visible = False
                b_ver_parciales.Visible = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the Spanish ordinal suffix that follows an exam number, for example 1 gives "er."
    ''' and 7 gives "mo.". Any value not listed returns an empty string.
    ''' </summary>
    Private Function Regresa_Lugar_Examen(ByVal obj_tipo_examen As Short) As String
        Dim cadena As String = ""

        Select Case obj_tipo_examen
            Case 1, 3
                cadena = "er."
            Case 2
                cadena = "do."
            Case 4, 5, 6
                cadena = "to."
            Case 7
                cadena = "mo."
            Case 8
                cadena = "vo."
        End Select

        Return cadena

    End Function
    ''' <summary>
    ''' Main constructor. It copies the caller's values into the form's shared state, derives the
    ''' faculty offsets and active column, opens a connection from the passed connection string,
    ''' then configures controls and labels.
    ''' </summary>
    Public Sub New(ByVal cadena_conexion As String, _
                        ByVal ciclo_escolar As String, _
                        ByVal priodo As String, _
                        ByVal cve_materia As String, _
                        ByVal grupo As String, _
                        ByVal rpeprofesor As String, _
                        ByVal nombre_captura As String, _
                        ByVal tipo_examen_capturar As TIPOSEXAMEN_MEDICINA, _
                        ByVal nombre_materia As String, _
                        ByVal nombre_profesor As String, _
                        ByVal horario As String, _
                        ByVal nivel_materia1 As Short, _
                        ByVal parcialesxmateria1 As Short, _
                        ByVal ordinario1 As Boolean, _
                        ByVal carrera1 As String, _
                        ByVal plan1 As Short, _
                        ByVal facultad1 As String, _
                        ByVal grado As Char, _
                        ByVal lclave_materia_kardex_ponderacion As ArrayList, _
                        ByVal grupoUsuario As String, _
                        Optional ByVal obj_caso_ponderacion1 As Short = 0, _
                        Optional ByVal DS_Ponderaciones As DataSet = Nothing)
        ' Llamada necesaria para el Diseñador.
        InitializeComponent()

        ' Keeps the caller's list on the form field. The parameter has the same name, so Me is
        ' needed to reach the field.
        Me.lclave_materia_kardex_ponderacion = lclave_materia_kardex_ponderacion

        clave_ciclo_escolar = ciclo_escolar
        periodo = priodo

        clave_materia = cve_materia
        clave_grupo = grupo
        rpe_profesor = rpeprofesor

        captura_calificacion = nombre_captura
        obj_tipo_examen = tipo_examen_capturar

        If ordinario = True Then
            obj_tipo_examen = IIf(obj_tipo_examen > 1, 1, obj_tipo_examen)
        End If

        nivel_materia = nivel_materia1
        parcialesxmateria = parcialesxmateria1

        ordinario = ordinario1
        carrera = carrera1
        plan = plan1
        facultad = facultad1
        clave_grado = grado

        suma_extra_medicina = 0

        ' Faculties "020" and "009" both get sumar_reg_administrativo = 1. Only "009" also gets
        ' suma_extra_medicina = 4, and every other faculty keeps both at 0.
        If facultad = "020" OrElse facultad = "009" Then
            sumar_reg_administrativo = 1

            If facultad = "009" Then
                suma_extra_medicina = 4
            End If
        Else
            sumar_reg_administrativo = 0
        End If

        ' Runs after parcialesxmateria, obj_tipo_examen and ordinario are assigned, because the
        ' column index depends on all three.
        columna_activa_habilitada = Regresa_ColumnaxTipoExamen(parcialesxmateria, obj_tipo_examen, ordinario, ocultar_columnas)

        no_clases_p1 = 0
        no_clases_impartidas = 0
        col_modificando = 0
        ren_modificando = 0
        modifico = False
        mostrar_dialogo = True
        iniciar_validacion = False
        dgv_datos.MultiSelect = False

        b_cancelar.Enabled = False
        b_cancelar.Refresh()

        b_guardar.Enabled = False
        b_guardar.Refresh()

        ' The optional weighting case defaults to 0, and only case 4 opens the calculate controls
        ' below.
        obj_caso_ponderacion = obj_caso_ponderacion1
        ' The connection string is assigned before the SqlConnection is built from
        ' My.Settings.conexion on the next line, so this order must be kept.
        My.Settings.ChangeConnectionString = cadena_conexion
        sqlconexion = New System.Data.SqlClient.SqlConnection(My.Settings.conexion.ToString)

        ' Called after ordinario is assigned from ordinario1, so the control layout follows the
        ' caller's mode.
        Habilita_Controles_Parciales(ordinario, nombre_materia)

        ' In ordinario mode the exam type picks the layout. Type 1 with weighting case 4 shows
        ' calculate for faculties other than 020/009, or for 020 when the law-career check passes,
        ' except for social-service subjects. Faculty 009 gets the button relabelled as weighting.
        ' Types 2, 3 and 4 lock the class-count group, and type 9 shows the view-partials button.
        If ordinario Then
            'aqui se ve si es medicina o no
            If obj_tipo_examen = 1 Then
                gb_no_clases.Enabled = False
                'hay que ver si la materia de sservicio social tb se le hara el calculo
                If obj_caso_ponderacion = 4 AndAlso facultad <> "020" AndAlso facultad <> "009" Then

                    If nombre_materia.ToUpper.Contains("SERVICIO SOCIAL") Then
                        gb_calcular.Visible = False
                        b_ver_parciales.Visible = False
                    Else
                        gb_calcular.Visible = True
                        gb_calcular.Refresh()
                        b_calcular.Visible = True
                        b_calcular.Refresh()
                    End If

                ElseIf obj_caso_ponderacion = 4 AndAlso facultad = "020" AndAlso OBJ_COMUNES_CALIF.ValidaCarreras_DERECHO_2019(plan, carrera) Then
                    If nombre_materia.ToUpper.Contains("SERVICIO SOCIAL") Then
                        gb_calcular.Visible = False
                        b_ver_parciales.Visible = False
                    Else
                        gb_calcular.Visible = True
                        gb_calcular.Refresh()
                        b_calcular.Visible = True
                        b_calcular.Refresh()
                    End If
                ElseIf facultad = "009" Then
                    b_calcular.Visible = True
                    b_calcular.Text = "Ponderar Calificaciones"
                    b_calcular.Refresh()
                End If
            ElseIf obj_tipo_examen = 2 Then
                gb_no_clases.Enabled = False
                'cuando son los ultimos tres exmanes
            ElseIf obj_tipo_examen = 3 Then
                gb_no_clases.Enabled = False
            ElseIf obj_tipo_examen = 4 Then
                'para examen extraordinario
                gb_no_clases.Enabled = False
            ElseIf obj_tipo_examen = 9 Then
                b_ver_parciales.Visible = True
                b_ver_parciales.Refresh()
            End If
        End If

        lab_materia.Text = nombre_materia
        lab_materia.Refresh()

        lab_profesor.Text = nombre_profesor
        lab_profesor.Refresh()

        lab_horario.Text = horario
        lab_horario.Refresh()

        Me.DS_Ponderaciones = DS_Ponderaciones

        ' Stored in lower case.
        Me.grupoUsuario = grupoUsuario.ToLower

        ' A professor name of "SIN_KARDEX" selects the SIN_KARDEX test case, and any other name
        ' selects NORMAL.
        If nombre_profesor = "SIN_KARDEX" Then
            objCasosPruebas = CASOS_PRUEBAS.SIN_KARDEX
        Else
            objCasosPruebas = CASOS_PRUEBAS.NORMAL
        End If

    End Sub

    ''' <summary>
    ''' Every command key goes to Codigo_ProcessCmdKey together with the grid, the edit cursor and
    ''' the capture context. Cursor and flag arguments are passed on and may be updated there. When
    ''' it reports RET_VAL.CONDICION the form's controls are disabled through
    ''' Deshabilita_Controles(0).
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean

        If Codigo_ProcessCmdKey(dgv_datos, col_modificando, ren_modificando, obj_areas, area_materia, _
                                  iniciar_validacion, msg, keyData, obj_tipo_examen, clave_ciclo_escolar, periodo, _
                                  clave_materia, clave_grupo, rpe_profesor, captura_calificacion, lab_guardando, modifico, _
                                  obj_tipo_validacion, departamento, nivel_servicio_social, nivel_materia, DT_Ingles, _
                                  OBJ_COMUNES_CALIF, facultad, esta_escrito_sd, ordinario, bandera_es_servicio_social, invalidar) = RET_VAL.CONDICION Then

            Deshabilita_Controles(0)
        End If

    End Function

    ''' <summary>
    ''' Returns True only when the DataSet exists, its PAGOCOMPLETO table has rows, and the first
    ''' row's pagos_captura_parciales is True. Only row 0 is read.
    ''' </summary>
    Private Function VerificaestaActivoPagosCapturaParciales(ByVal DS_Datos As DataSet) As Boolean

        Dim estas_activo As Boolean = False
        ' AndAlso stops before the table is touched when DS_Datos is Nothing.
        If Not DS_Datos Is Nothing AndAlso Not DS_Datos.Tables(TABLAS.PAGOCOMPLETO).Rows.Count = 0 Then
            If DS_Datos.Tables(TABLAS.PAGOCOMPLETO).Rows(0).Item("pagos_captura_parciales") = True Then
                estas_activo = True
            End If
        End If

        Return estas_activo

    End Function

    ''' <summary>
    ''' Same test as the partials version, reading pagos_captura_finales from row 0 of PAGOCOMPLETO.
    ''' </summary>
    Private Function VerificaestaActivoPagosCapturaFinales(ByVal DS_Datos As DataSet) As Boolean

        Dim estas_activo As Boolean = False
        If Not DS_Datos Is Nothing AndAlso Not DS_Datos.Tables(TABLAS.PAGOCOMPLETO).Rows.Count = 0 Then
            If DS_Datos.Tables(TABLAS.PAGOCOMPLETO).Rows(0).Item("pagos_captura_finales") = True Then
                estas_activo = True
            End If
        End If

        Return estas_activo

    End Function

    ''' <summary>
    ''' Colours each grid row's active cell by payment status. A match with pagos_al_corriente True
    ''' leaves the row unchanged. A match that is not current but has prorroga_pago turns yellow.
    ''' Every other case turns orange-red, and so do the earlier partial cells.
    ''' </summary>
    Private Sub MuestraMorosos(ByRef dgv_datos As DataGridView, ByVal col_modificando As Short, ByVal DS_Datos As DataSet)
        Dim ya_encontrado As Boolean = False

        If dgv_datos.Rows.Count > 0 Then

            For i = 0 To dgv_datos.Rows.Count - 1
                ' The flag is reset for every grid row, so a match on one student does not carry
                ' over to the next.
                ya_encontrado = False
                If DS_Datos.Tables(TABLAS.ALUMNOSPAGO).Rows.Count <> 0 Then
                    For k = 0 To DS_Datos.Tables(TABLAS.ALUMNOSPAGO).Rows.Count - 1

                        ' Column 1 of the grid holds the student key that is compared with
                        ' clave_unica.
                        If CInt(dgv_datos.Rows(i).Cells(1).Value) = DS_Datos.Tables(TABLAS.ALUMNOSPAGO).Rows(k).Item("clave_unica") Then

                            If DS_Datos.Tables(TABLAS.ALUMNOSPAGO).Rows(k).Item("pagos_al_corriente") = True Then
                                ya_encontrado = True
                                Exit For
                            Else

                                If DS_Datos.Tables(TABLAS.ALUMNOSPAGO).Rows(k).Item("prorroga_pago") = True Then
                                    dgv_datos.Rows(i).Cells(col_modificando).Style.BackColor = Color.Yellow
                                Else
                                    dgv_datos.Rows(i).Cells(col_modificando).Style.BackColor = Color.OrangeRed

                                    If ordinario Then
                                        Dim esta_otro As Short = 0
                                        ' In ordinario mode esta_otro goes 1, 3, 5, and so on.
                                        ' With parcialesxmateria = 3 and col_modificando = 10,
                                        ' cells 9, 7 and 5 are coloured.
                                        For b = 0 To parcialesxmateria - 1
                                            esta_otro += 1
                                            dgv_datos.Rows(i).Cells(col_modificando - esta_otro).Style.BackColor = Color.OrangeRed
                                            esta_otro += 1
                                        Next
                                    Else
                                        Dim esta_otro As Short = 0
                                        ' In partial mode the offsets are 2, 4, and so on, once
                                        ' per earlier exam. Exam type 3 at column 10 colours cells
                                        ' 8 and 6, and exam type 1 colours none.
                                        If obj_tipo_examen > 1 Then
                                            For b = 1 To obj_tipo_examen - 1
                                                esta_otro += 2
                                                dgv_datos.Rows(i).Cells(col_modificando - esta_otro).Style.BackColor = Color.OrangeRed
                                            Next
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        ' Runs only on the last payment row when no current-payment match was
                        ' found. The yellow check keeps a student who matched with an extension
                        ' from being recoloured orange-red.
                        If ya_encontrado = False Then
                            If k = DS_Datos.Tables(TABLAS.ALUMNOSPAGO).Rows.Count - 1 Then
                                If dgv_datos.Rows(i).Cells(col_modificando).Style.BackColor <> Color.Yellow Then
                                    dgv_datos.Rows(i).Cells(col_modificando).Style.BackColor = Color.OrangeRed

                                    If ordinario Then
                                        Dim esta_otro As Short = 0
                                        For b = 0 To parcialesxmateria - 1
                                            esta_otro += 1
                                            dgv_datos.Rows(i).Cells(col_modificando - esta_otro).Style.BackColor = Color.OrangeRed
                                            esta_otro += 1
                                        Next
                                    Else
                                        Dim esta_otro As Short = 0
                                        If obj_tipo_examen > 1 Then
                                            For b = 1 To obj_tipo_examen - 1
                                                esta_otro += 2
                                                dgv_datos.Rows(i).Cells(col_modificando - esta_otro).Style.BackColor = Color.OrangeRed
                                            Next
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                Else
                    ' An empty payment table marks every student as not current.
                    dgv_datos.Rows(i).Cells(col_modificando).Style.BackColor = Color.OrangeRed

                    If ordinario Then
                        Dim esta_otro As Short = 0
                        For b = 0 To parcialesxmateria - 1
                            esta_otro += 1
                            dgv_datos.Rows(i).Cells(col_modificando - esta_otro).Style.BackColor = Color.OrangeRed
                            esta_otro += 1
                        Next
                    Else
                        Dim esta_otro As Short = 0
                        If obj_tipo_examen > 1 Then
                            For b = 1 To obj_tipo_examen - 1
                                esta_otro += 2
                                dgv_datos.Rows(i).Cells(col_modificando - esta_otro).Style.BackColor = Color.OrangeRed
                            Next
                        End If
                    End If
                End If
            Next

        End If
    End Sub

    'muestra quienes ya pagaron
    Private Sub mensajeYaPagaron(ByRef dgv_datos As DataGridView)
        ' Counts matched students, so that only the first message replaces the error box text and
        ' later ones are appended.
        Dim contadorYaPago As Short = 0
        If dgv_datos.Rows.Count > 0 Then
            For i = 0 To dgv_datos.Rows.Count - 1
                ' listaYaPagaron and listatTipoPago are read by the same index j, so they must
                ' stay aligned.
                For j As Short = 0 To CShort(listaYaPagaron.Count - 1)
                    If CInt(dgv_datos.Rows(i).Cells(1).Value) = listaYaPagaron(j).ToString Then
                        If contadorYaPago = 0 Then
                            ' The first message includes the payment type, and later messages use
                            ' a fixed "already paid" ending.
                            tb_errores.Text = "Se Actualizo Alguna Calificación del Alumnno " & listaYaPagaron(j).ToString & ", " & listatTipoPago(j).ToString
                        Else
                            tb_errores.Text = tb_errores.Text & vbCrLf & "Se Actualizo Alguna Calificación del Alumnno " & listaYaPagaron(j).ToString & ", Ya Realizo su Pago."
                        End If
                        ' The whole row is painted light green, not just the active cell.
                        dgv_datos.Rows(i).DefaultCellStyle.BackColor = Color.LightGreen
                        contadorYaPago += 1
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same matching as MuestraMorosos, but every student not shown as current gets the active cell
    ''' painted red and made read-only. Current students' cells are left unchanged, and no read-only
    ''' state is cleared here.
    ''' </summary>
    Private Sub BloqueaMorosos(ByRef dgv_datos As DataGridView, ByVal col_modificando As Short, ByVal DS_Datos As DataSet)
        Dim ya_encontrado As Boolean = False

        If dgv_datos.Rows.Count > 0 Then
            For i = 0 To dgv_datos.Rows.Count - 1
                ya_encontrado = False
                If DS_Datos.Tables(TABLAS.ALUMNOSPAGO).Rows.Count <> 0 Then
                    For k = 0 To DS_Datos.Tables(TABLAS.ALUMNOSPAGO).Rows.Count - 1
                        If CInt(dgv_datos.Rows(i).Cells(1).Value) = DS_Datos.Tables(TABLAS.ALUMNOSPAGO).Rows(k).Item("clave_unica") Then
                            If DS_Datos.Tables(TABLAS.ALUMNOSPAGO).Rows(k).Item("pagos_al_corriente") = True Then
                                ya_encontrado = True
                                Exit For
                            Else
                                dgv_datos.Rows(i).Cells(col_modificando).Style.BackColor = Color.Red
                                dgv_datos.Rows(i).Cells(col_modificando).ReadOnly = True
                            End If
                        End If

                        If ya_encontrado = False Then
                            ' Reaching the last payment row without a current match locks the
                            ' cell.
                            If k = DS_Datos.Tables(TABLAS.ALUMNOSPAGO).Rows.Count - 1 Then
                                dgv_datos.Rows(i).Cells(col_modificando).Style.BackColor = Color.Red
                                dgv_datos.Rows(i).Cells(col_modificando).ReadOnly = True
                            End If
                        End If
                    Next
                Else
                    ' With no payment rows at all, every student's active cell is locked.
                    dgv_datos.Rows(i).Cells(col_modificando).Style.BackColor = Color.Red
                    dgv_datos.Rows(i).Cells(col_modificando).ReadOnly = True

                End If
            Next

        End If
    End Sub
    ''' <summary>
    ''' Moves the edit cursor between paired columns in partial mode only; ordinario mode leaves it
    ''' unchanged. An even column is a grade column: on DOWN the cursor moves left one column to
    ''' faltas/no-clases, at row 0. An odd column always moves right to the grade column, at the
    ''' last row on UP and row 0 otherwise.
    ''' </summary>
    Private Sub ValidarRenglon_Faltas_o_Parciales(ByRef obj_tipo_examen As TIPOSEXAMEN_MEDICINA, ByRef dgv_datos As DataGridView, ByRef ren_modificando As Short, ByRef col_modificando As Short, ByRef obj_tipo_validacion As TIPO_VALIDACION, ByRef iniciar_validacion As Boolean, ByVal tecla As String, ByVal habilitar_celda As Boolean)

        If ordinario = False Then
            If col_modificando Mod 2 = 0 Then
                'pasara a validar las faltas
                If tecla = "DOWN" Then
                    ' Only one column stays writable: the current one is locked before the next
                    ' one is opened. For example, column 8 with DOWN locks 8 and opens 7.
                    iniciar_validacion = False
                    dgv_datos.Columns(col_modificando).ReadOnly = True
                    ren_modificando = 0
                    col_modificando -= 1
                    dgv_datos.Columns(col_modificando).ReadOnly = False
                    dgv_datos.RefreshEdit()
                    obj_tipo_validacion = TIPO_VALIDACION.FALTAS_NO_CLASES
                End If
            Else
                iniciar_validacion = False
                dgv_datos.Columns(col_modificando).ReadOnly = True
                If tecla = "UP" Then
                    ' Going up from the faltas column resumes grading at the bottom row, for
                    ' example column 7 with UP goes to column 8, last row.
                    ren_modificando = CShort(dgv_datos.Rows.Count - 1)
                Else
                    ren_modificando = 0
                End If

                col_modificando += 1
                dgv_datos.Columns(col_modificando).ReadOnly = False
                dgv_datos.RefreshEdit()
                obj_tipo_validacion = TIPO_VALIDACION.CALIFICACION

            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the class-count label, textbox and checkbox for the current partial. When a
    ''' first-partial class count is already stored, it turns off the dialog flag field and copies
    ''' that count into the caller's variable.
    ''' </summary>
    Private Sub Mostrar_Diagolo_NumeroParciales(ByVal parcialesxmateria As Short, ByRef mostrar_dialgo As Boolean, ByRef no_clases_impartidas As Short, ByVal ordinario As Boolean)
        lab_no_clases.Text = "Parcial " & obj_tipo_examen.ToString
        lab_no_clases.Visible = True
        lab_no_clases.Refresh()
        tb_no_clases.Visible = True
        tb_no_clases.Refresh()
        chb_no_faltas.Visible = True
        chb_no_faltas.Refresh()

        If no_clases_p1 <> 0 Then
            mostrar_dialogo = False
            no_clases_impartidas = no_clases_p1
        End If
    End Sub

    ''' <summary>
    ''' Reads parcialesxmateria from the first row of DT into the caller's variable and returns
    ''' True. For a Nothing or empty table it returns False and leaves the variable unchanged.
    ''' </summary>
    Private Function Regresa_NumeroExamenesxParcial(ByVal DT As DataTable, ByRef parcialesxmateria As Short) As Boolean

        If Not DT Is Nothing AndAlso DT.Rows.Count > 0 Then

            parcialesxmateria = DT.Rows(0).Item("parcialesxmateria")

            Return True
        End If


        Return False
    End Function

End Class
