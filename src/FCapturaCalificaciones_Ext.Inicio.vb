' Captures one group's extraordinario grades and saves them row by row. The constructor takes the
' subject, group, teacher and exam context, opens the SQL connection and fills the header labels.
' Load queries the group's data, fills the grid and leaves only the extraordinario column
' editable. Key handling validates each grade before the cursor moves; Calcular (faculty "009")
' fills that column with each student's weighted grade from his previous group; Guardar checks
' both dates and writes the column. The flag iniciar_validacion stays False until Load finishes,
' which keeps the validation and change handlers inactive while the grid is filled;
' col_modificando and ren_modificando track the cell being captured, and modifico tracks unsaved
' changes.
Imports ComunesCalif
Imports ComunesCalif.Comunes

Partial Public Class FCapturaCalificaciones_Ext
    Inherits System.Windows.Forms.Form

    'datos que recibe el formulario desde el formulario de grupos disponibles
    Dim lclave_materia_kardex As ArrayList

    ''' <summary>
    ''' Copies the received context into form fields that the rest of the code reads instead of
    ''' parameters, resets the capture state, and builds the SQL connection before any handler runs.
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
                        ByVal carrera1 As String, _
                        ByVal plan1 As Short, _
                        ByVal facultad1 As String, _
                        ByVal lclave_materia_kardex As ArrayList, _
                        ByVal grupoUsuario As String)
        ' Llamada necesaria para el Diseñador.
        InitializeComponent()

        clave_ciclo_escolar = ciclo_escolar
        periodo = priodo
        clave_materia = cve_materia
        clave_grupo = grupo
        rpe_profesor = rpeprofesor
        captura_calificacion = nombre_captura
        obj_tipo_examen = tipo_examen_capturar
        nivel_materia = nivel_materia1
        parcialesxmateria = parcialesxmateria1
        carrera = carrera1
        plan = plan1
        facultad = facultad1
        Me.lclave_materia_kardex = lclave_materia_kardex
        ' Stored lowercased, so any comparison against grupoUsuario must also use lowercase text.
        Me.grupoUsuario = grupoUsuario.ToLower

        ' These are reset before Load. iniciar_validacion stays False so that filling the grid
        ' neither runs ValidarDatos from the key handler nor enables Guardar through
        ' CellValueChanged.
        suma_extra_medicina = 0
        col_modificando = 0
        ren_modificando = 0
        modifico = False
        iniciar_validacion = False
        salirr = SALIDA.NO
        obj_estado_programa = ESTADO_PROGRAMA.NORMAL

        ' The received connection string is handed to the settings first; the connection is
        ' created afterwards from My.Settings.conexion, which later queries in this form also use.
        My.Settings.ChangeConnectionString = cadena_conexion
        sqlconexion = New System.Data.SqlClient.SqlConnection(My.Settings.conexion.ToString)

        ' The labels come straight from the caller and are never looked up again, so they show
        ' whatever the opener passed.
        lab_materia.Text = nombre_materia
        lab_profesor.Text = nombre_profesor
        lab_horario.Text = horario
    End Sub

    ''' <summary>
    ''' Loads the group and fills the grid with the students who may sit the exam; the
    ''' extraordinario column (3) is the one captured.
    ''' </summary>
    Private Sub FCapturaCalificaciones_Ext_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim msg As String = ""
        Dim existen_calificaciones_extra As Boolean = False
        Dim existen_calificaciones_parcial_extra As Boolean = False
        Dim no_acta_ext As String = ""
        Dim indice_extra As Short = 0

        ' One query returns every table this form uses, by index: 0 enrolments (grid rows), 1
        ' partials, 4 the subject area, 6 the students weighted by Calcular, 8 the social-service
        ' level.
        OBJ_COMUNES_CALIF = New Comunes
        ds_datos = OBJ_COMUNES_CALIF.Consulta_Capturas_BD(clave_ciclo_escolar, periodo, clave_grupo, clave_materia, "", 1, My.Settings.conexion)
        ' With no dataset or no tables the form marks its exit as SALIDA.ERROR and closes before
        ' any table index is read, which would otherwise fail.
        If ds_datos Is Nothing OrElse ds_datos.Tables.Count = 0 Then
            MessageBox.Show("NO fué posible mostrar las Calificaciones", "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            salirr = SALIDA.ERROR
            Me.Close()
            Return
        End If
        DT_Inscripciones = ds_datos.Tables(0)
        DT_Ingles = OBJ_COMUNES_CALIF.Regresa_Claves_Ingles_TE(My.Settings.conexion)
        Compartida.Regresa_Area(ds_datos.Tables(4), area_materia)
        OBJ_COMUNES_CALIF.Regresa_NivelServicioSocial(ds_datos.Tables(8), nivel_servicio_social)
        DT_fechas_ciclo_escolar = OBJ_COMUNES_CALIF.Regresa_CiclosEscolares_BD(msg, My.Settings.conexion)

        ' The DataTable is bound first so Prepara_Columnas_DataGridView can work on the grid's
        ' columns. Each pass then adds one enrolment row to the same bound table and gets it back.
        Dim DT_gridview As DataTable = Crea_Columnas_DataTablexCodigo()
        dgv_datos.DataSource = DT_gridview
        dgv_datos = Prepara_Columnas_DataGridView(dgv_datos)
        For i As Short = 0 To ds_datos.Tables(0).Rows.Count - 1
            DT_gridview = Inserta_Renglones_DataTablexCodigo2(ds_datos.Tables(0).Rows(i), DT_gridview, i, ds_datos, obj_tipo_examen, existen_calificaciones_extra, no_acta_ext, indice_extra, existen_calificaciones_parcial_extra, lclave_materia_kardex, OBJ_COMUNES_CALIF, plan, carrera, facultad)
        Next

        ' The DataTable ordinal of "extraordinario" is used as the grid column index, so the grid
        ' columns must keep the table's order. That column alone is made writable.
        col_modificando = DT_gridview.Columns("extraordinario").Ordinal
        columna_activa_habilitada = col_modificando
        dgv_datos.Columns(col_modificando).ReadOnly = False
        ' Set last, so that validation and change tracking start only after the rows are in place.
        iniciar_validacion = True
    End Sub

    ''' <summary>
    ''' Enter, Tab and the arrows validate the grade being captured; a valid one moves the grid on to
    ''' the student above (Up) or below (the other keys), which Mono's grid does not do once the edit
    ''' is confirmed here. A grade that ValidarDatos refuses is cleared and its key kept from the
    ''' grid, so the cell is not left, and the invalidar it sets is spent here, so the next entry is
    ''' checked too; the grid takes the focus back from the error's message box, so that entry can
    ''' be typed.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' Keys are intercepted only while the grid has the focus or is editing, so Enter and Tab
        ' in the date pickers and the acta box behave normally.
        If iniciar_validacion AndAlso dgv_datos.RowCount > 0 AndAlso dgv_datos.CurrentCell IsNot Nothing AndAlso (dgv_datos.Focused OrElse dgv_datos.IsCurrentCellInEditMode) Then
            Select Case keyData
                Case Keys.Enter, Keys.Tab, Keys.Up, Keys.Down
                    ' The row is captured before validation so that a refused value is cleared in
                    ' the row being edited, not in the row the key would move to.
                    ren_modificando = dgv_datos.CurrentCell.RowIndex
                    If ValidarDatos(iniciar_validacion, dgv_datos, obj_areas, area_materia, col_modificando, ren_modificando, obj_tipo_validacion, obj_tipo_examen, departamento, nivel_servicio_social, nivel_materia, clave_materia, DT_Ingles) = RET_VAL.INCORRECTO Then
                        Limpiar_Celda_ValorErroneo(dgv_datos, col_modificando, ren_modificando)
                        invalidar = False
                        dgv_datos.Focus()
                        ' Returning True consumes the key, so the grid never sees it and the
                        ' cursor stays on the refused cell.
                        Return True
                    End If
                    ' After a valid grade the row is moved here, and the key still goes on to the
                    ' base handling.
                    Mover_Renglon_Tras_La_Tecla(dgv_datos, ren_modificando, col_modificando, keyData)
            End Select
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    'Variable global de configuracion de ponderaciones 

    Private Function ValidarDatos(ByVal iniciar_validacion As Boolean, ByRef dgv_datos As DataGridView, ByVal obj_areas As AREAS, ByRef area_materia As Integer, ByRef col_modificando As Int16, ByRef ren_modificando As Int16, ByRef obj_tipo_validacion As TIPO_VALIDACION, ByVal obj_tipo_examen As TIPOSEXAMEN_MEDICINA, ByRef departamento As Int16, ByRef nivel_servicio_social As Int16, ByVal nivel_materia As Int16, ByVal clave_materia As String, ByVal DT_Ingles As DataTable) As RET_VAL
        ' The parameter hides the field of the same name. When False, any value is accepted as
        ' correct.
        If iniciar_validacion Then
            ' Social service at the same level as the subject, or a subject found among the
            ' English keys, is validated as ES_USAC. For example, area SS with
            ' nivel_servicio_social 2 and nivel_materia 2 takes this branch.
            If (area_materia = AREAS.SS AndAlso nivel_servicio_social = nivel_materia) OrElse Compartida.Valida_Clave_Ingles(clave_materia, DT_Ingles) Then
                obj_tipo_validacion = TIPO_VALIDACION.ES_USAC
                Return Me.ValidarCalificacion(dgv_datos, obj_tipo_validacion, col_modificando, ren_modificando)
            Else
                ' Outside those subjects, extraordinario and titulo de suficiencia accept
                ' ES_CUALQUIERA, and every other exam type uses ES_EXAMENES. The chosen type is
                ' written back through obj_tipo_validacion.
                If obj_tipo_examen = TIPOSEXAMEN_MEDICINA.EXTRAORDINARIO OrElse obj_tipo_examen = TIPOSEXAMEN_MEDICINA.TITULO_SUFICIENCIA Then
                    obj_tipo_validacion = TIPO_VALIDACION.ES_CUALQUIERA
                Else
                    obj_tipo_validacion = TIPO_VALIDACION.ES_EXAMENES
                End If
                Return Me.ValidarCalificacion(dgv_datos, obj_tipo_validacion, col_modificando, ren_modificando)
            End If
        Else
            Return RET_VAL.CORRECTO
        End If
    End Function

    ''' <summary>
    ''' Checks the cell at ren/col and ignores the calificacion argument. For example, " NP " gives
    ''' True, "9.5" and "10" give True, "10.5" and "abc" give False, and an empty cell gives False.
    ''' </summary>
    Private Function EsValida(ByVal dgv_datos As DataGridView, ByVal calificacion As String, ByVal ren As Int16, ByVal col As Int16) As Boolean
        Dim valor As Double = 0

        If dgv_datos.Rows(ren).Cells(col).Value IsNot DBNull.Value AndAlso _
            dgv_datos.Rows(ren).Cells(col).Value IsNot Nothing AndAlso _
                dgv_datos.Rows(ren).Cells(col).Value <> "" Then


            Try
                ' "SD" and "NP" are accepted after trimming and skip the numeric checks.
                If CStr(dgv_datos.Rows(ren).Cells(col).Value).Trim = "SD" OrElse CStr(dgv_datos.Rows(ren).Cells(col).Value).Trim = "NP" Then
                    Return True
                Else
                    ' CDbl raises an exception on non-numeric text; the Catch turns that into
                    ' False.
                    valor = CDbl(dgv_datos.Rows(ren).Cells(col).Value)
                End If

            Catch ex As Exception
                Return False
            End Try

            ' The upper limit is 10. Values above it are refused after they pass the numeric
            ' conversion.
            If dgv_datos.Rows(ren).Cells(col).Value > 10 Then
                Return False
            End If
        Else
            Return False 'Notifico que la celda tiene algo mal
        End If
        Return True 'notifico que esta BIEN EL VALOR
    End Function

    ''' <summary>
    ''' Checks the acta number and date against each other and shows a message box for the first
    ''' rule broken. It returns True when both are absent, and in that case clears existen_datos.
    ''' </summary>
    Private Function Validar_Datos_Kardex(ByVal obj_tipo_examen As TIPOSEXAMEN_MEDICINA, ByVal tb_no_acta As TextBox, ByVal dt_fecha_acta As DateTimePicker, ByRef existen_datos As Boolean, ByRef no_Acta As String, ByRef fecha_acta As String) As Boolean
        ' A number longer than three characters needs a checked date. A number of exactly three
        ' characters is not tested here.
        If tb_no_acta.Text <> "" AndAlso tb_no_acta.Text.Length > 3 Then

            'valida que la fecha de seleccion
            If dt_fecha_acta.Checked = False Then
                MessageBox.Show("Debe seleccionar la FECHA para poder Guardarla", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If
        End If

        ' A checked date needs a number of at least three characters. For example, "12" with a
        ' checked date is refused with the second message.
        If dt_fecha_acta.Checked Then
            If tb_no_acta.Text = "" OrElse tb_no_acta.Text.Length < 3 Then

                If tb_no_acta.Text = "" Then
                    MessageBox.Show("Es necesario capturar el NO. de ACTA", "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                ElseIf tb_no_acta.Text.Length < 3 Then
                    MessageBox.Show("Es necesario Capturar un NO. de ACTA Correcto", "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                End If
            End If
        End If

        'Siempre tiene que existir un ACTA EN SISTEMAS DE MEDICINA
        If (tb_no_acta.Text = "" OrElse tb_no_acta.Text.Length < 3) AndAlso dt_fecha_acta.Checked = False Then
            ' When neither number nor date was given, existen_datos becomes False; otherwise it
            ' keeps whatever the caller passed in.
            existen_datos = False
        End If

        ' The outputs are filled only when existen_datos is True, with the date in the current
        ' culture's short format.
        If existen_datos Then
            no_Acta = tb_no_acta.Text
            fecha_acta = dt_fecha_acta.Value.ToShortDateString
        End If

        Return True
    End Function

    Private Function Regresa_NoAsistencias() As Int16
        Return 0 'SI ES CERO
    End Function

    ''' <summary>
    ''' Clears the refused value and puts the cursor back on that cell, so the teacher re-enters it
    ''' in place.
    ''' </summary>
    Private Sub Limpiar_Celda_ValorErroneo(ByRef dgv_datos As DataGridView, ByVal col_modificando As Int16, ByVal ren_modificando As Int16)
        dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value = ""
        ' RefreshEdit makes the open editing control show the emptied value instead of the refused
        ' text.
        dgv_datos.RefreshEdit()
        dgv_datos.CurrentCell = dgv_datos.Rows(ren_modificando).Cells(col_modificando)
    End Sub

    ''' <summary>
    ''' Saves only after a chain of checks, each of which stops at the first failure: both pickers
    ''' checked, application not after delivery, both dates inside the school cycle, no clash with
    ''' other exams, then the save itself.
    ''' </summary>
    Private Sub b_guardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_guardar.Click

        'A partir de PERIODO 20113 plan 98 y subsecuentes
        'esta pantalla se usara para Extraordinario,Título, Suficiencia [Servicio Social], o todos los exámen correspondientes a SEGUNDA OPORTUNIDAD + FECHA ENTREGA DE CALIFICACIONES

        Dim validacion_fecha_aplicacion As String = ""
        Dim validacion_fecha_entrega As String = ""

        ' Clears the previous save's error list, because Codigo_b_guardar appends to it.
        tb_errores.Text = ""
        tb_errores.Refresh()

        ' cuando hace clici en el boton de GUARDAR del formulario POR MEDICINA
        'Si yo aqui puedo determinar si es Examen Extraordinario, Suficiencia o Título

        'validar la fechas del exámen de aplicacion y la fecha entrega de calificaciones
        If dtp_fecha_aplicacion.Checked AndAlso dtp_fecha_entrega.Checked Then

            ' Both range checks run here, but their messages are shown only after the comparison
            ' between the two dates has passed.
            validacion_fecha_aplicacion = OBJ_COMUNES_CALIF.Valida_Fecha(dtp_fecha_aplicacion.Value, DT_fechas_ciclo_escolar, clave_ciclo_escolar, periodo, " APLICACIÓN DEL EXAMEN.")
            validacion_fecha_entrega = OBJ_COMUNES_CALIF.Valida_Fecha(dtp_fecha_entrega.Value, DT_fechas_ciclo_escolar, clave_ciclo_escolar, periodo, " ENTREGA DE CALIFICACIONES.")

            Dim validacion_aplicacion_vs_entrega As String = OBJ_COMUNES_CALIF.Compara_Fecha(dtp_fecha_aplicacion.Value, " APLICACIÓN DEL EXAMEN ", dtp_fecha_entrega.Value, " ENTREGA DE CALIFICACIONES ")

            ' A failed comparison unchecks the delivery date, so Guardar cannot be retried until
            ' it is chosen again, and returns before the grid is focused again.
            If validacion_aplicacion_vs_entrega <> "" Then 'si hay error ha salir
                MessageBox.Show(validacion_aplicacion_vs_entrega, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                dtp_fecha_entrega.Checked = False
                Return
            End If

            Dim existen_datos As Boolean = False
            Dim error_sistema As Boolean = False

            If validacion_fecha_aplicacion = "" AndAlso validacion_fecha_entrega = "" Then

                ' validamos que la fecha de aplicacion no coincida con ninguna de los otros tipos de exámenes
                Dim error_validacion_fechas_otros_exámenes As String = OBJ_COMUNES_CALIF.Valida_Fechas_vs_Otros_Examenes_Ordinario(clave_materia, _
                                                        clave_grupo, _
                                                        rpe_profesor, _
                                                        clave_ciclo_escolar, _
                                                        periodo, dtp_fecha_entrega.Value.ToShortDateString, _
                                                        dtp_fecha_aplicacion.Value.ToShortDateString, _
                                                            New SqlClient.SqlConnection(My.Settings.conexion), facultad, obj_tipo_examen, True)

                ' Codigo_b_guardar asks for confirmation, writes the column and locks it while
                ' saving; the next line unlocks it whatever the outcome.
                If error_validacion_fechas_otros_exámenes = "" Then

                    ' aqui se tienen los tres botones de TITULO, SUFICIENCIA y EXTRAORDINARIO 
                    Codigo_b_guardar(dgv_datos, obj_tipo_examen, clave_ciclo_escolar, periodo, clave_materia, clave_grupo, rpe_profesor, captura_calificacion, lab_guardando, modifico, DT_Inscripciones, dtp_fecha_entrega.Value, chb_no_acta, tb_no_acta, dtp_fecha_aplicacion.Value, existen_datos, error_sistema, plan, carrera)

                    Me.dgv_datos.Columns(col_modificando).ReadOnly = False 'Habilita que se pueda modificar
                    Me.dgv_datos.Focus()
                Else
                    MessageBox.Show(error_validacion_fechas_otros_exámenes, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            Else 'MANDAR MENSAJE DE ERROR
                ' False means both dates were chosen but at least one is outside the cycle;
                ' Mostrar_Msg_Error_Fecha shows the first error found.
                Mostrar_Msg_Error_Fecha(dtp_fecha_aplicacion, dtp_fecha_entrega, validacion_fecha_aplicacion, validacion_fecha_entrega, False)
            End If
        Else 'si no pusieron las fechas
            Mostrar_Msg_Error_Fecha(dtp_fecha_aplicacion, dtp_fecha_entrega, validacion_fecha_aplicacion, validacion_fecha_entrega, True)
        End If

        ' Every path except the date-comparison error returns the cursor to the cell being
        ' captured.
        Me.dgv_datos.Focus()
        If ren_modificando <> -1 Then
            Me.dgv_datos.Rows(ren_modificando).Cells(col_modificando).Selected = True
        End If

    End Sub

    ''' <summary>
    ''' Shows one message: with falta_seleccionar the first unchecked picker, application before
    ''' delivery; otherwise the first non-empty validation message.
    ''' </summary>
    Private Sub Mostrar_Msg_Error_Fecha(ByVal dtp_fecha_aplicacion As DateTimePicker, _
                                            ByVal dtp_fecha_entrega As DateTimePicker, _
                                            ByVal validacion_fecha_aplicacion As String, _
                                            ByVal validacion_fecha_entrega As String, _
                                            ByVal falta_seleccionar As Boolean)


        If falta_seleccionar Then
            If dtp_fecha_aplicacion.Checked = False Then
                MessageBox.Show("Es necesario seleccionar la FECHA DE APLICACIÓN DEL EXAMEN.", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ElseIf dtp_fecha_entrega.Checked = False Then
                MessageBox.Show("Es necesario seleccionar la FECHA DE ENTREGA DE CALIFICACIONES.", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Else
            If validacion_fecha_aplicacion <> "" Then
                MessageBox.Show(validacion_fecha_aplicacion, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ElseIf validacion_fecha_entrega <> "" Then
                MessageBox.Show(validacion_fecha_entrega, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End If
    End Sub

    ''' <summary>
    ''' After the teacher confirms, writes each grade of the extraordinario column through
    ''' Inserta_Parciales_BD with the row's career, plan and generation; the students whose grade
    ''' could not be written are listed in tb_errores. True when every grade was written.
    ''' </summary>
    Private Function Codigo_b_guardar(ByRef dgv_datos As DataGridView, ByVal obj_tipo_examen As Short, ByVal clave_ciclo_escolar As String, ByVal periodo As String, ByVal clave_materia As String, ByVal clave_grupo As String, ByVal rpe_profesor As String, ByVal captura_calificacion As String, ByRef lab_guardando As Label, ByRef modifico As Boolean, ByVal DT_Inscripciones As DataTable, ByVal fecha_entrega As Date, ByVal chb_no_acta As CheckBox, ByVal tb_no_acta As TextBox, ByVal fecha_aplicacion As Date, ByRef existen_datos As Boolean, ByRef error_sistema As Boolean, ByVal plan As Short, ByVal carrera As String) As Boolean
        ' Anything but Yes leaves the grid, the column and the error list untouched.
        If MessageBox.Show("¿ Está seguro(a) que desea guardar ? ", "AVISO", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) <> Windows.Forms.DialogResult.Yes Then
            Return False
        End If
        ' EndEdit commits the cell still being edited, so the last grade typed is included in the
        ' loop below.
        dgv_datos.EndEdit()
        ' The capture column is locked so values cannot change while rows are being written.
        dgv_datos.Columns(col_modificando).ReadOnly = True
        lab_guardando.Visible = True
        lab_guardando.Refresh()
        For Each renglon As DataGridViewRow In dgv_datos.Rows
            Dim calificacion As Object = renglon.Cells("extraordinario").Value
            ' Empty cells are skipped. existen_datos becomes True as soon as one grade is found.
            If calificacion IsNot Nothing AndAlso calificacion IsNot DBNull.Value AndAlso CStr(calificacion) <> "" Then
                existen_datos = True
                Dim errorr As String = ""
                Select Case Inserta_Parciales_BD(clave_ciclo_escolar, periodo, clave_materia, clave_grupo, obj_tipo_examen, captura_calificacion, errorr, CStr(renglon.Cells("clave_unica").Value), CStr(renglon.Cells("cve_carrera").Value), CStr(renglon.Cells("cve_plan_estudios").Value), CShort(renglon.Cells("generacion").Value), CStr(calificacion), fecha_aplicacion.ToShortDateString, fecha_entrega.ToShortDateString)
                    ' A duplicate is listed in tb_errores but does not set error_sistema, so the
                    ' method can still return True and report success.
                    Case INSERCION.DAT_DUPLICADOS
                        Compartida.Insertar_Tb_Error(tb_errores, renglon, " La calificación ya estaba guardada.")
                    Case INSERCION.FALLO
                        error_sistema = True
                        Compartida.Insertar_Tb_Error(tb_errores, renglon, " NO se guardó la calificación. " & errorr)
                End Select
            End If
        Next
        lab_guardando.Visible = False
        lab_guardando.Refresh()
        ' modifico stays True only when a write failed, so a clean save clears the pending-change
        ' state.
        modifico = error_sistema
        If error_sistema Then
            MessageBox.Show("NO se guardaron todas las calificaciones", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            MessageBox.Show("Se guardaron las calificaciones", "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        Return Not error_sistema
    End Function

    Private Sub b_cancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_cancelar.Click

    End Sub

    ''' <summary>
    ''' In the normal state Codigo_b_salir decides the exit. Otherwise the exit needs confirmation,
    ''' and leaving mid-correction writes a log entry first.
    ''' </summary>
    Private Sub b_salir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_salir.Click

        If Me.obj_estado_programa = ESTADO_PROGRAMA.NORMAL Then
            Codigo_b_salir(Me, sender, salirr, modifico, obj_estado_programa)
        Else
            Dim resp As DialogResult
            resp = MessageBox.Show("No a terminado el proceso de CORRECCIÓN." & _
                       "Es necesario que terminarlo completamente." & vbCrLf & vbCrLf & "Las calificaciones podrian quedar inconsistentes." & vbCrLf & vbCrLf & "¿ aún asi desea salir ?", "PREGUNTA", MessageBoxButtons.YesNo, MessageBoxIcon.Error)

            ' On Yes the log names the exam type and the group, then the exit proceeds with
            ' SALIDA.SALIR; on No, salirr records SALIDA.NO_SALIR and the form stays open.
            If resp = Windows.Forms.DialogResult.Yes Then
                'cerrar el programa y activar las bandera en false
                'GRABAR UN LOG QUE NOS INDIQUE QUE NO TERMINO LA CORRECION DE EXÁMENES EXTRAORDINARIOS para ese GRUPO
                Compartida.InsertaLogInscripciones_BD(clave_ciclo_escolar, periodo, My.Settings.conexion.ToString, "Salio sin haber terminado la corrección de calificaciones, para: " & obj_tipo_examen.ToString, plan, carrera, captura_calificacion, clave_grupo, clave_materia, 0)
                salirr = SALIDA.SALIR
                Codigo_b_salir(Me, sender, salirr, modifico, obj_estado_programa)
            Else
                salirr = SALIDA.NO_SALIR
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs after Load. It sets the initial state of Guardar, marks restricted students, focuses
    ''' the first cell and sets the faculty logo, or closes the form when there are no students.
    ''' </summary>
    Private Sub FCapturaCalificaciones_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        'validar si puede modificar calificaciones o no
        If facultad = "009" Then
            'no mostrar cambiar las calificaciones
            'por tiempo que se pidio que se desabilitara
        Else
            ' Outside faculty "009", Guardar starts disabled; a cell change, a valid acta number
            ' or both checked dates enable it.
            b_guardar.Enabled = False
            b_guardar.Refresh()

        End If


        ' Receives the editable column index so the marking applies to the column being captured.
        MuestraMorosos(dgv_datos, columna_activa_habilitada, ds_datos) 'muestra los morosos, maestros jubilados o licencia


        If dgv_datos.Rows.Count > 0 Then
            dgv_datos.Focus()
            ' ren_modificando is 0 here, set by the constructor, so the first student's capture
            ' cell is selected.
            dgv_datos.Rows(ren_modificando).Cells(col_modificando).Selected = True
            dgv_datos.RefreshEdit()
            If facultad = "009" Then
                pb_logotipo.BackgroundImage = My.Resources.logo_medicinaPng
                pb_logotipo.BackgroundImageLayout = ImageLayout.Stretch
            ElseIf facultad = "020" Then 'Facultad de derecho
                pb_logotipo.BackgroundImage = My.Resources.Derecho
                pb_logotipo.Location = New System.Drawing.Point(1083, 15)
                pb_logotipo.Size = New System.Drawing.Size(100, 87)
                pb_logotipo.BackgroundImageLayout = ImageLayout.Stretch
            Else 'figura LOGO de la facultad de ingeniería
                ' Other faculties load their logo from the first row returned by
                ' Consulta_Facultad_FE; with no table the picture box is left as it is.
                Dim data As DataTable
                data = Compartida.Consulta_Facultad_FE(sqlconexion)
                If data IsNot Nothing Then
                    pb_logotipo.BackgroundImage = Compartida.Carga_Imagen_Bitmap(data.Rows(0))
                    pb_logotipo.BackgroundImageLayout = ImageLayout.Stretch
                End If
            End If
            pb_logotipo.Refresh()
        Else


            ' Empty enrolment table: the form closes with SALIDA.SALIR instead of an error.
            MessageBox.Show("No hay Alumnos que tengan derecho a Exámen EXTRAORDINARIO", "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            salirr = SALIDA.SALIR
            Me.Close()

        End If

    End Sub

    ''' <summary>
    ''' Any edit after Load, including values written by Calcular, enables Guardar and Cancelar and
    ''' marks the form as modified.
    ''' </summary>
    Private Sub dgv_datos_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv_datos.CellValueChanged
        If iniciar_validacion Then
            b_guardar.Enabled = True
            b_guardar.Refresh()
            b_cancelar.Enabled = True
            b_cancelar.Refresh()
            modifico = True
        End If
    End Sub

    Private Sub tb_no_clases_p1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If iniciar_validacion AndAlso habilito_modificar Then
            b_guardar.Enabled = True
            b_guardar.Refresh()
            b_cancelar.Enabled = True
            b_cancelar.Refresh()
            modifico = True
        End If
    End Sub

    Private Sub tb_no_clases_p3_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If iniciar_validacion Then
            b_guardar.Enabled = True
            b_guardar.Refresh()
            b_cancelar.Enabled = True
            b_cancelar.Refresh()
            modifico = True
        End If
    End Sub

    Private Sub tb_no_clases_p2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If iniciar_validacion Then
            b_guardar.Enabled = True
            b_guardar.Refresh()
            b_cancelar.Enabled = True
            b_cancelar.Refresh()
            modifico = True
        End If
    End Sub

    ''' <summary>
    ''' Maps each row's numero_parcial 1, 2 or 3 to the matching output and ignores any other
    ''' number. A later row for the same partial overwrites an earlier one, and outputs with no row
    ''' keep their incoming value.
    ''' </summary>
    Private Sub Regresa_No_Clases_Parciales(ByVal DT_NoClases As DataTable, ByRef no_clases_p1 As Int16, ByRef no_clases_p2 As Int16, ByRef no_clases_p3 As Int16)
        If DT_NoClases IsNot Nothing AndAlso DT_NoClases.Rows.Count > 0 Then
            For i As Int16 = 0 To DT_NoClases.Rows.Count - 1
                If DT_NoClases.Rows(i).Item("numero_parcial") IsNot DBNull.Value AndAlso DT_NoClases.Rows(i).Item("numero_parcial") IsNot Nothing Then
                    If DT_NoClases.Rows(i).Item("numero_parcial") = 1 Then
                        no_clases_p1 = DT_NoClases.Rows(i).Item("numero_clases")
                    ElseIf DT_NoClases.Rows(i).Item("numero_parcial") = 2 Then
                        no_clases_p2 = DT_NoClases.Rows(i).Item("numero_clases")
                    ElseIf DT_NoClases.Rows(i).Item("numero_parcial") = 3 Then
                        no_clases_p3 = DT_NoClases.Rows(i).Item("numero_clases")
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Each output is replaced only when its column holds a value; a null column leaves the
    ''' caller's value unchanged.
    ''' </summary>
    Private Sub Regresa_No_Fecha_Acta(ByRef no_acta As String, ByRef fecha_acta As String, ByVal row As DataRow)
        If row.Item("numero_acta") IsNot Nothing AndAlso row.Item("numero_acta") IsNot DBNull.Value Then no_acta = row.Item("numero_acta")
        If row.Item("fecha_acta") IsNot Nothing AndAlso row.Item("fecha_acta") IsNot DBNull.Value Then fecha_acta = row.Item("fecha_acta")
    End Sub

    ''' <summary>
    ''' Guardar is enabled only while the acta number is longer than three characters. For example,
    ''' "123" disables it and "1234" enables it.
    ''' </summary>
    Private Sub tb_no_acta_regular_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tb_no_acta.TextChanged
        If iniciar_validacion Then
            If CType(sender, TextBox).Text <> "" AndAlso CType(sender, TextBox).Text.Length > 3 Then
                b_guardar.Enabled = True
                b_guardar.Refresh()
            Else
                b_guardar.Enabled = False
                b_guardar.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checking the application date enables Guardar only if the delivery date is also checked, and
    ''' it turns the label blue. Unchecking it disables Guardar and turns the label black.
    ''' </summary>
    Private Sub dtp_fecha_aplicacion_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtp_fecha_aplicacion.ValueChanged
        If iniciar_validacion Then
            'verficar qe este selecconado el check
            If CType(sender, DateTimePicker).Checked Then
                If dtp_fecha_entrega.Checked Then
                    b_guardar.Enabled = True
                    b_guardar.Refresh()
                End If
                lab_fecha_aplicacion.ForeColor = System.Drawing.Color.Blue
                lab_fecha_aplicacion.Refresh()
            Else
                b_guardar.Enabled = False
                b_guardar.Refresh()
                lab_fecha_aplicacion.ForeColor = System.Drawing.Color.Black
                lab_fecha_aplicacion.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The weighting runs only for faculty "009" and only after confirmation. Any non-empty result,
    ''' success text included, is shown in a message box.
    ''' </summary>
    Private Sub b_calcular_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles b_calcular.Click
        If iniciar_validacion Then
            Dim resultado As String = ""
            If ds_datos IsNot Nothing AndAlso ds_datos.Tables.Count > 0 Then
                If facultad = "009" Then
                    Dim resp As DialogResult
                    resp = MessageBox.Show("¿ Esta seguro que desea generar la PONDERACION DE CALIFICACIONES ?", "PREGUNTA", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    If resp = Windows.Forms.DialogResult.Yes Then
                        resultado = Calcular_PromedioPonderado_Extra_MEDICINA(ds_datos.Tables(1), ds_datos.Tables(0), parcialesxmateria, facultad, obj_tipo_examen, lPonderaciones_Grupos_Anteriores, DS_CalificacionesAlumnos, "L", col_modificando, dgv_datos)
                    End If
                End If

                If resultado <> "" Then
                    MessageBox.Show(resultado, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Else
                MessageBox.Show(resultado, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Fills the capture column with weighted grades from table 6, then builds
    ''' lPonderaciones_Grupos_Anteriores from them. The returned text reports the outcome and is
    ''' empty when either table has no rows.
    ''' </summary>
    Private Function Calcular_PromedioPonderado_Extra_MEDICINA(ByVal DT_Parciales As DataTable, ByVal DT_Claves_Unicas As DataTable, ByVal parcialesxmateria As Int16, ByVal facultad As String, ByVal obj_tipo_examen As Int16, ByRef lPonderaciones_Grupos_Anteriores As ArrayList, ByRef DS_CalificacionesAlumnos As DataSet, ByVal claveGrado As String, ByVal col_modificando As Int16, ByRef dgv_datos As DataGridView) As String


        'me va a decir de que materia y que grupo y periodo
        'tengo que obtener todos los grupos que atendio ese maestro 

        'Aqui se va a mandar llamar cuando haga clic en el boton de calcular ponderacion

        'consultar los datos de la calificacion que trajo el grupo anterior
        'El programa se debe de generalizar para cualquier maestro, sin que importe la carrera que sea.

        Dim num_parciales As Double = 0
        Dim total_calificaciones As Int16 = 0
        Dim DT_CopiaParciales As New DataTable
        Dim num_renglones_parciales As Int16 = 0

        Dim parametros_out As String = ""
        Dim lParametros_Grupos_Anteriores_Alumno As ArrayList = Nothing ' Sirve para saber si un alumno existio en el periodo anterior para hacer su copia de lPonderaciones de las ponderacion de alumnos _  
        'en el grupo anterior y el nuevo para cambio de inscripcion hcer un grupo mas grande evitando quitar o agregar a algunos_ 
        Dim lPonderaciones_Grupos_Anteriores_Alumno As ArrayList = Nothing
        Dim resultado_ponderacion As INSERTO_PONDERACION = 0

        If DT_Parciales IsNot Nothing AndAlso DT_Parciales.Rows.Count > 0 AndAlso DT_Claves_Unicas IsNot Nothing AndAlso DT_Claves_Unicas.Rows.Count > 0 Then

            Dim bandera_encontro_hist_baja As Boolean = False
            Dim msg_error As String = ""
            Dim msg_error_ponderacion As String = ""
            Dim msg_error_bloquear As String = ""
            ' DS_CalificacionesAlumnos is reset so that Crea_lPonderacion_ExtraOrdinario builds it
            ' from scratch. Students it could not weight end up in msg_error_bloquear.
            DS_CalificacionesAlumnos = Nothing
            'obtiene una lista de ponderaciones pero con el alumno y grupo anteriores
            lponderacion = Crea_lPonderacion_ExtraOrdinario(ds_datos.Tables(6), clave_materia, clave_ciclo_escolar, periodo, lponderacion, DS_CalificacionesAlumnos, msg_error, msg_error_bloquear, msg_error_ponderacion)

            ' A database error stops the process before the grid is touched, and its message is
            ' returned as is.
            If msg_error_ponderacion = "" Then
                dgv_datos = Inserta_lPonderacion_DataGrid(lponderacion, dgv_datos, resultado_ponderacion, col_modificando)
                ' Only when at least one grid row received a grade are the previous-group
                ' weightings built and Guardar enabled.
                If resultado_ponderacion = INSERTO_PONDERACION.SI_INSERTO Then
                    'crear las coleccion de las calificaciones ponderadas con calificacion de alum grupo anterior para la materia que imparten de maestro 
                    lPonderaciones_Grupos_Anteriores = OBJ_COMUNES_CALIF.Crea_lPonderaciones_Grupos_Periodo_Anterior(DS_CalificacionesAlumnos, msg_error, facultad, obj_tipo_examen, True, msg_error_bloquear, captura_calificacion, claveGrado, parametros_out)
                    ' A non-empty parametros_out after that call is taken as failure and replaced
                    ' with the failure text; an empty one counts as success.
                    If parametros_out <> "" Then
                        parametros_out = "NO se lograron PONDERAR las calificaciones"
                    Else
                        parametros_out = "Se terminó la ponderación de las calificaciones"
                        'habilitar el boton de GUARDAR 
                        b_guardar.Enabled = True
                        b_guardar.Refresh()
                    End If
                ElseIf resultado_ponderacion = INSERTO_PONDERACION.NO_INSERTO Then
                    ' No weighted grade matched a grid row, for example when every student lacked
                    ' a previous group.
                    parametros_out = "NO fueron ponderadas las calificaciones."
                Else
                    parametros_out = "Ocurrió un error al ponderar."
                End If
            Else
                parametros_out = msg_error_ponderacion
            End If
        End If
        Return parametros_out
    End Function

    ''' <summary>
    ''' For each student enrolled in the subject (table 6 of the group), the grade he brings from
    ''' his previous group of the subject, weighted with that group's weighting of each partial.
    ''' The grades go to DS_CalificacionesAlumnos.Tables(0) (clave_unica, clave_materia,
    ''' calificacion) and their rows are returned; students with no previous group are named in
    ''' msg_error_bloquear, and a database failure comes back in msg_error_ponderacion.
    ''' </summary>
    Private Function Crea_lPonderacion_ExtraOrdinario(ByVal DT_Inscripciones As DataTable, ByVal clave_materia As String, ByVal clave_ciclo_escolar As String, ByVal periodo As String, ByVal lponderacion As ArrayList, ByRef DS_CalificacionesAlumnos As DataSet, ByRef msg_error As String, ByRef msg_error_bloquear As String, ByRef msg_error_ponderacion As String) As ArrayList
        ' One stored-procedure adapter is reused for every student, and only @clave_unica changes
        ' between calls.
        Dim adap As New SqlClient.SqlDataAdapter("Consulta_Calificaciones_Grupo_Anterior", sqlconexion)
        ' The incoming list is replaced, so the result holds only the rows created by this call.
        lponderacion = New ArrayList
        DS_CalificacionesAlumnos = New DataSet
        Dim DT_Calificaciones As DataTable = DS_CalificacionesAlumnos.Tables.Add("calificaciones")
        DT_Calificaciones.Columns.Add("clave_unica")
        DT_Calificaciones.Columns.Add("clave_materia")
        DT_Calificaciones.Columns.Add("calificacion")
        Try
            adap.SelectCommand.CommandType = CommandType.StoredProcedure
            adap.SelectCommand.Parameters.Add("@clave_unica", SqlDbType.Int, 7)
            adap.SelectCommand.Parameters.Add("@clave_materia", SqlDbType.Int, 5).Value = clave_materia
            adap.SelectCommand.Parameters.Add("@ciclo", SqlDbType.Char, 9).Value = clave_ciclo_escolar
            adap.SelectCommand.Parameters.Add("@periodo", SqlDbType.Char, 2).Value = periodo
            For Each inscripcion As DataRow In DT_Inscripciones.Rows
                Dim DTP As New DataTable
                Dim suma As Double = 0
                Dim pesos As Double = 0
                ' Each Fill adds that student's partials from his previous group to a fresh
                ' DataTable.
                adap.SelectCommand.Parameters("@clave_unica").Value = inscripcion("clave_unica")
                adap.Fill(DTP)
                For Each parcial As DataRow In DTP.Rows
                    ' Non-numeric grades such as "NP" are skipped and add neither score nor
                    ' weight.
                    If IsNumeric(parcial("calificacion")) Then
                        ' A fraction weight n stands for 1 / n.
                        Dim peso As Double = IIf(parcial("es_fraccion") = 1, 1 / parcial("ponderacion"), parcial("ponderacion"))
                        ' Example: a 9 with weight 2 and a 6 with weight 1 give suma 24 and pesos
                        ' 3, so the stored grade is "8.0"; with es_fraccion 1 and ponderacion 2,
                        ' the weight would be 0.5.
                        suma += CDbl(parcial("calificacion")) * peso
                        pesos += peso
                    End If
                Next
                ' When no partial is numeric, pesos stays 0. This guard keeps the division from
                ' running and lists the student instead.
                If pesos > 0 Then
                    lponderacion.Add(DT_Calificaciones.Rows.Add(inscripcion("clave_unica"), clave_materia, Format(suma / pesos, "0.0")))
                Else
                    ' Keys are joined with ", ", so three failures read as "a, b, c".
                    msg_error_bloquear &= IIf(msg_error_bloquear = "", "", ", ") & CStr(inscripcion("clave_unica"))
                End If
            Next
        Catch ex As Exception
            ' Any exception ends the loop. Rows already added stay in the list and in
            ' DS_CalificacionesAlumnos.
            msg_error_ponderacion = ex.Message
        End Try
        adap.Dispose()
        Return lponderacion
    End Function

    ''' <summary>
    ''' Writes each weighted grade of lponderacion (rows with clave_unica and calificacion) into the
    ''' student's cell of column col_modificando; resultado is SI_INSERTO when one was written.
    ''' </summary>
    Private Function Inserta_lPonderacion_DataGrid(ByVal lponderacion As ArrayList, ByVal dgv_datos As DataGridView, ByRef resultado As INSERTO_PONDERACION, ByVal col_modificando As Int16) As DataGridView
        ' Every pair of weighted grade and grid row is compared. Matching is by clave_unica as
        ' text, and a student matched twice keeps the last value.
        resultado = INSERTO_PONDERACION.NO_INSERTO
        For Each ponderacion As DataRow In lponderacion
            For Each renglon As DataGridViewRow In dgv_datos.Rows
                If CStr(renglon.Cells("clave_unica").Value) = CStr(ponderacion("clave_unica")) Then
                    ' Writing the cell raises CellValueChanged, which enables Guardar and sets
                    ' modifico.
                    renglon.Cells(col_modificando).Value = ponderacion("calificacion")
                    resultado = INSERTO_PONDERACION.SI_INSERTO
                End If
            Next
        Next
        Return dgv_datos
    End Function

End Class
