' Validates grade entries in the laboratory capture grid and runs the form's Save, Cancel, Exit
' and Calculate actions. Cell checks go through ValidarDatos, which checks nothing until
' iniciar_validacion is True and then applies either an AC/NA literal check or the shared numeric
' check. Change handlers on the grid, the class-count box, the act number and the date pickers
' turn Save on or off; the grid and class-count handlers also enable Cancel and set modifico,
' which the Save, Cancel and Exit routines receive. Save checks both dates against the school
' cycle and against the group's other exams before handing the grid to Codigo_b_guardar, while
' Calculate builds averages from the tables in ds_datos. ren_modificando and col_modificando track
' the cell that gets focus after the form is shown, after saving and after the no-absences box is
' unchecked.
Imports ComunesCalif
Imports System.Data.SqlClient
Imports Valida_Datos_Calificaciones

Partial Public Class FCapturaCalificaciones_Laboratorio
    Inherits System.Windows.Forms.Form

#Region "VARIABLES"

#End Region 'Declarar Variables.

#Region "Metodos para validar calificaciones"
    ''' <summary>
    ''' Literal grade check, used when the subject accepts literals. It reads the cell as trimmed
    ''' upper-case text, so " ac " passes as "AC". Any other text shows an error, sets invalidar and
    ''' returns the user to the cell in edit mode. Empty or null values also return INCORRECTO and
    ''' reopen the cell, but they show no message and leave invalidar unchanged.
    ''' </summary>
    Private Function ValidarCalificacion2(ByRef dgv_datos As DataGridView, ByVal col_modificando As Short, ByVal ren_modificando As Short, ByRef invalidar As Boolean) As RET_VAL
        Dim valor As String

        ' EndEdit commits the editor's pending text into the cell Value; without it the read below
        ' would see the value from before the current keystrokes.
        dgv_datos.EndEdit()

        ' The null-conditional makes valor Nothing when the cell holds no value instead of
        ' throwing; the outer Else handles that case.
        valor = dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value?.ToString.ToUpper.Trim


        If valor IsNot Nothing Then
            If Not valor = "" Then
                If valor = "AC" OrElse valor = "NA" Then
                    Return RET_VAL.CORRECTO
                Else
                    MessageBox.Show("Solamente se Permiten AC y NA", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    invalidar = True
                    ' Setting CurrentCell back and calling BeginEdit(True) keeps the user editing
                    ' the rejected cell with its text selected.
                    dgv_datos.CurrentCell = dgv_datos.Rows(ren_modificando).Cells(col_modificando)
                    dgv_datos.BeginEdit(True)
                    Return RET_VAL.INCORRECTO
                End If

            Else
                dgv_datos.CurrentCell = dgv_datos.Rows(ren_modificando).Cells(col_modificando)
                dgv_datos.BeginEdit(True)
                Return RET_VAL.INCORRECTO
            End If
        Else
            dgv_datos.CurrentCell = dgv_datos.Rows(ren_modificando).Cells(col_modificando)
            dgv_datos.BeginEdit(True)
            Return RET_VAL.INCORRECTO

        End If

    End Function

    ''' <summary>
    ''' Entry point for cell validation. It returns CORRECTO with no check while iniciar_validacion
    ''' is False, so values placed in the grid before that flag is set are not validated. Once the
    ''' flag is on, acepta_literales chooses between the AC/NA check and ValidarCalificacion with
    ''' ValidarCampoVacioNumerico10.
    ''' </summary>
    Private Function ValidarDatos(ByVal iniciar_validacion As Boolean, ByRef dgv_datos As DataGridView, ByVal obj_areas As AREAS, ByRef area_materia As Integer, ByRef col_modificando As Short, ByRef ren_modificando As Short, ByRef obj_tipo_validacion As Comunes.TIPO_VALIDACION, ByVal obj_tipo_examen As Comunes.TIPOSEXAMEN_MEDICINA, ByRef departamento As Short, ByRef nivel_servicio_social As Short, ByVal nivel_materia As Short, ByVal clave_materia As String, ByRef habilitar_celda As Boolean, ByVal DT_Ingles As DataTable, ByVal OBJ_COMUNES_CALIF As ComunesCalif.Comunes, ByVal facultad As String, ByVal esta_escrito_sd As Boolean, ByVal ordinario As Boolean, ByVal bandera_es_servicio_social As Boolean, ByRef invalidar As Boolean, ByVal plan As Short, ByVal carrera As String) As RET_VAL

        If iniciar_validacion = True Then
            ' acepta_literales is a form field, not a parameter, so the choice follows the form's
            ' current subject setup.
            If acepta_literales Then
                Return ValidarCalificacion2(dgv_datos, col_modificando, ren_modificando, invalidar)
            Else
                Return ValidarCalificacion(dgv_datos, Comunes.TIPO_VALIDACION.ValidarCampoVacioNumerico10, col_modificando, ren_modificando, habilitar_celda, Me.OBJ_COMUNES_CALIF, Me.facultad, Me.esta_escrito_sd, Me.ordinario, Me.obj_tipo_examen, Me.bandera_es_servicio_social, Me.invalidar)
            End If 'If acepta_literales Then
        End If 'If iniciar_validacion = True Then

        ' Reached only when iniciar_validacion is False.
        Return RET_VAL.CORRECTO

    End Function 'Para Validar Areas Sociales

    ''' <summary>
    ''' Returns True for "SD" or "NP" in any letter case, and for any value convertible to Double
    ''' that is not above 10. DBNull, Nothing, empty text, non-numeric text and values above 10
    ''' return False. For example, "9.5" gives True, "10.5" gives False, and "abc" fails the
    ''' conversion and gives False. The cell at ren, col is read directly.
    ''' </summary>
    Private Function EsValida(ByVal dgv_datos As DataGridView, ByVal calificacion As String, ByVal ren As Short, ByVal col As Short) As Boolean
        'Declarar variables auxiliares
        Dim num_aux As Double = 0.0
        Dim ex As Exception

        'Formatear la cadena
        If Not dgv_datos.Rows(ren).Cells(col).Value Is DBNull.Value Then
            ' The Nothing test comes first, so the late-bound <> "" comparison never runs on an
            ' empty cell.
            If Not dgv_datos.Rows(ren).Cells(col).Value Is Nothing AndAlso dgv_datos.Rows(ren).Cells(col).Value <> "" Then
                ' The Try covers both the SD/NP test and the Double conversion, so a value that
                ' cannot be cast to String or Double lands in the Catch and returns False.
                Try
                    'El campo se puso SD
                    If CType(dgv_datos.Rows(ren).Cells(col).Value, String).ToUpper.Trim = "SD" OrElse CType(dgv_datos.Rows(ren).Cells(col).Value, String).ToUpper.Trim = "NP" Then
                        Return True
                    End If 'If CType(dgv_datos.Rows(ren).Cells(col).Value, String).ToUpper = "SD" Then

                    'Checar si el valor de la calificacion era numérico
                    num_aux = CType(dgv_datos.Rows(ren).Cells(col).Value, Double) 'Conversión numérica

                Catch ex
                    Return False
                End Try 'Try

                'El campo no se puso SD: checar limites numéricos
                If dgv_datos.Rows(ren).Cells(col).Value > 10 Then
                    ' Reached only after a successful conversion; a value of exactly 10 still
                    ' counts as valid.
                    Return False
                End If 'If dgv_datos.Rows(ren).Cells(col).Value > 10 Then
            Else
                Return False
            End If
        Else
            Return False
        End If 'If dgv_datos.Rows(ren, col).Value <> System.DBNull.Value Then

        Return True
    End Function 'EsValida

    ''' <summary>
    ''' Reads a cell by column name as a Short, for partial exams only. When ordinario is True it
    ''' returns 0 without looking at the row. In partial mode, DBNull, Nothing or empty text also
    ''' give 0, and a cell holding "7" gives 7.
    ''' </summary>
    Private Function RegresaExisteDatoDataGridViewRowCell(ByVal renglon As DataGridViewRow, ByVal nombreCampo As String) As Short

        If Not ordinario Then
            If Not renglon.Cells(nombreCampo).Value Is DBNull.Value Then
                If Not renglon.Cells(nombreCampo).Value Is Nothing AndAlso renglon.Cells(nombreCampo).Value() <> "" Then
                    Return CType(renglon.Cells(nombreCampo).Value, Short)
                Else
                End If
            Else
            End If
        End If

        Return 0


    End Function

#End Region 'Validar Calificaciones.


#Region "Botones"
    ''' <summary>
    ''' Save handler. Both date pickers must be checked. Each date is then checked against the
    ''' school cycle dates in DT_fechas_ciclo_escolar, and the two dates are compared with each
    ''' other. Codigo_b_guardar runs only when all of these checks and the check against the group's
    ''' other exams return empty strings; any non-empty result is shown as an error and nothing is
    ''' saved.
    ''' </summary>
    Private Sub b_guardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_guardar.Click

        Dim mensaje_error As String
        Dim mensaje_error_no_clases_p1 As String 'Auxiliar para las fechas de aplicacion y entrega de calificaciones
        Dim mensaje_error_no_clases_p2 As String 'Auxiliar para las fechas de aplicacion y entrega de calificaciones
        Dim mensaje_error_Fechas_vs_Otros_Exa As String
        tb_errores.Text = ""
        tb_errores.Refresh()
        If dtp_fecha_aplicacion.Checked AndAlso dtp_fecha_entrega.Checked Then

            ' Both cycle checks run before either result is tested, and the other-exams query
            ' below runs even when one of them has already failed.
            mensaje_error_no_clases_p1 = OBJ_COMUNES_CALIF.Valida_Fecha(dtp_fecha_aplicacion.Value, DT_fechas_ciclo_escolar, clave_ciclo_escolar, periodo, " APLICACIÓN DEL EXAMEN.")
            mensaje_error_no_clases_p2 = OBJ_COMUNES_CALIF.Valida_Fecha(dtp_fecha_entrega.Value, DT_fechas_ciclo_escolar, clave_ciclo_escolar, periodo, " ENTREGA DE CALIFICACIONES.")
            ' This comparison result is tested first. When it fails, the entry date is unchecked
            ' so the user has to pick it again, and the next Save stops at the first guard until
            ' they do.
            mensaje_error = OBJ_COMUNES_CALIF.Compara_Fecha(dtp_fecha_aplicacion.Value, " APLICACIÓN DEL EXAMEN ", dtp_fecha_entrega.Value, " ENTREGA DE CALIFICACIONES ")

            If mensaje_error = "" Then

                ' Partial exams are checked with parcialesxmateria against the other partials, and
                ' ordinary exams use the ordinary variant. Both get a new SqlConnection built from
                ' My.Settings.conexion and receive the dates as short-date strings.
                If ordinario = False Then
                    mensaje_error_Fechas_vs_Otros_Exa = OBJ_COMUNES_CALIF.Valida_Fechas_vs_Otros_Examenes_Parciales(clave_materia, clave_grupo, rpe_profesor, clave_ciclo_escolar, periodo, dtp_fecha_entrega.Value.ToShortDateString, dtp_fecha_aplicacion.Value.ToShortDateString, New SqlClient.SqlConnection(My.Settings.conexion), facultad, Me.obj_tipo_examen, parcialesxmateria, True)
                Else
                    mensaje_error_Fechas_vs_Otros_Exa = OBJ_COMUNES_CALIF.Valida_Fechas_vs_Otros_Examenes_Ordinario(clave_materia, clave_grupo, rpe_profesor, clave_ciclo_escolar, periodo, dtp_fecha_entrega.Value.ToShortDateString, dtp_fecha_aplicacion.Value.ToShortDateString, New SqlClient.SqlConnection(My.Settings.conexion), facultad, Me.obj_tipo_examen, True)
                End If 'If ordinario = False Then

                If mensaje_error_no_clases_p1 = "" AndAlso mensaje_error_no_clases_p2 = "" Then

                    If mensaje_error_Fechas_vs_Otros_Exa = "" Then

                        Codigo_b_guardar(dgv_datos, obj_tipo_examen, clave_ciclo_escolar, periodo, clave_materia, clave_grupo, rpe_profesor, captura_calificacion, lab_guardando, modifico, DT_Inscripciones, DT_Faltas, dtp_fecha_entrega.Value, dtp_fecha_aplicacion.Value, plan, carrera, tb_no_acta.Text, tb_no_clases)


                        ' DesHabilitar_Captura_WEB returns a grid that is assigned back to
                        ' dgv_datos, so any cells it locks after saving stay locked in the form's
                        ' reference.
                        dgv_datos = DesHabilitar_Captura_WEB(facultad, obj_caso_ponderacion, col_modificando, obj_tipo_examen, dgv_datos, plan, carrera)

                        dgv_datos.Focus()
                        ' Focus goes back to the cell tracked in ren_modificando and
                        ' col_modificando.
                        dgv_datos.Rows(ren_modificando).Cells(col_modificando).Selected = True
                        ''''''''''''''''''''''''''''''''''''''''''''''''''
                        '''DESHABILITAR EL FOCO SI FALTAN LOS PARCIALES'''
                        ''''''''''''''''''''''''''''''''''''''''''''''''''

                        If facultad = "020" AndAlso ordinario Then
                            ' For faculty "020" in ordinary exams, the cells of students who lack
                            ' partials are blocked, using tables 1 and 0 of ds_datos.
                            BloqueaCeldasSinTodosParciales(ds_datos.Tables(1), ds_datos.Tables(0), parcialesxmateria, dgv_datos, col_modificando)

                        End If
                        ''''''''''''''''''''''''''''''''''''''''''''''''''

                        If VerificaestaActivoPagosCapturaParciales(ds_datos) Then
                            ' When payment checking is active for captures, students with debts
                            ' are marked again after saving, as the Shown handler does when the
                            ' form opens.
                            MuestraMorosos(dgv_datos, col_modificando, ds_datos)
                        End If
                        ''''''''''''''''''''''''''''''''''''''''''''''''''

                    Else
                        MessageBox.Show(mensaje_error_Fechas_vs_Otros_Exa, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If 'If mensaje_error_Fechas_vs_Otros_Exa = "" Then

                Else
                    ' Only the first failing cycle message is shown; a bad entry date is reported
                    ' only once the application date passes.
                    If mensaje_error_no_clases_p1 <> "" Then
                        MessageBox.Show(mensaje_error_no_clases_p1, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ElseIf mensaje_error_no_clases_p2 <> "" Then
                        MessageBox.Show(mensaje_error_no_clases_p2, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If 'If mensaje_error_no_clases_p1 <> "" Then
                End If 'If mensaje_error_no_clases_p1 = "" AndAlso mensaje_error_no_clases_p2 = "" Then

            Else
                MessageBox.Show(mensaje_error, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                dtp_fecha_entrega.Checked = False

            End If 'If mensaje_error = "" Then
        Else

            ' Only the first unchecked picker is reported; if both are unchecked, only the
            ' application date message appears.
            If Not dtp_fecha_aplicacion.Checked Then
                MessageBox.Show("Es necesario seleccionar la FECHA DE APLICACIÓN DEL EXAMEN.", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ElseIf Not dtp_fecha_entrega.Checked Then
                MessageBox.Show("Es necesario seleccionar la FECHA DE ENTREGA DE CALIFICACIONES.", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

        End If 'If dtp_fecha_aplicacion.Checked AndAlso dtp_fecha_entrega.Checked Then
    End Sub

    Private Sub b_cancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_cancelar.Click
        ' Cancel and Exit hand off to shared routines, passing the form state they read or reset,
        ' such as modifico, salirr and obj_estado_programa.
        Codigo_b_cancelar(dgv_datos, obj_tipo_examen, clave_ciclo_escolar, periodo, clave_materia, clave_grupo, rpe_profesor, captura_calificacion, col_modificando, ren_modificando, lab_guardando, modifico, no_clases_impartidas)
    End Sub

    Private Sub b_salir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_salir.Click
        Codigo_b_salir(Me, sender, salirr, modifico, obj_estado_programa)
    End Sub
#End Region

    ''' <summary>
    ''' Runs when the form is first displayed. With rows present, it focuses the tracked cell and
    ''' then loads the faculty logo. The exception is faculty "020" with exam type 1 in ordinary
    ''' mode with missing partials, where the current cell is deselected instead. With no rows, it
    ''' warns, sets salirr to ERROR and closes the form. The debtor marking at the end runs in both
    ''' cases.
    ''' </summary>
    Private Sub FCapturaCalificaciones_Laboratorio_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        'Imprimir Logotipos facultades.
        'Moviendo el foco para la primera calificación.
        If dgv_datos.Rows.Count > 0 Then

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            '''''No establecer el foco para la Facultad de Derecho en ordinario
            If facultad = "020" AndAlso obj_tipo_examen = 1 AndAlso ordinario AndAlso faltanParciales Then
                dgv_datos.CurrentCell.Selected = False

            Else
                'Esta validacion es valida para las demas Facultades
                dgv_datos.Focus()
                dgv_datos.Rows(ren_modificando).Cells(col_modificando).Selected = True
                If dgv_datos.Rows(ren_modificando).Cells(col_modificando).Style.BackColor <> Color.OrangeRed Then
                    dgv_datos.Rows(ren_modificando).Cells(col_modificando).Selected = True
                Else
                End If
                dgv_datos.RefreshEdit()
                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            End If 'If facultad = "020" AndAlso obj_tipo_examen = 1 AndAlso ordinario Then

            ' Faculties "009" and "020" use bundled resources, and "020" also gets a fixed
            ' position and size. Any other faculty loads its logo from the first row returned by
            ' Consulta_Facultad_FE and gets no logo when that call returns Nothing.
            If facultad = "009" Then
                pb_logotipo.BackgroundImage = My.Resources.logo_medicinaPng
                pb_logotipo.BackgroundImageLayout = ImageLayout.Stretch
            ElseIf facultad = "020" Then
                pb_logotipo.BackgroundImage = My.Resources.Derecho
                pb_logotipo.Location = New Point(1083, 15)
                pb_logotipo.Size = New Size(100, 87)
                pb_logotipo.BackgroundImageLayout = ImageLayout.Stretch
            Else
                Dim dtlogos_fe As DataTable = Compartida.Consulta_Facultad_FE(sqlconexion)
                If Not dtlogos_fe Is Nothing Then
                    pb_logotipo.BackgroundImage = Compartida.Carga_Imagen_Bitmap(dtlogos_fe.Rows(0))
                    pb_logotipo.BackgroundImageLayout = ImageLayout.Stretch
                End If
            End If
            pb_logotipo.Refresh()

        Else
            MessageBox.Show("NO fué posible mostrar las Calificaciones", "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            salirr = Comunes.SALIDA.ERROR
            Me.Close()

        End If 'If dgv_datos.Rows.Count > 0 Then

        If VerificaestaActivoPagosCapturaParciales(ds_datos) Then
            MuestraMorosos(dgv_datos, col_modificando, ds_datos)
        End If

    End Sub

    ''' <summary>
    ''' Checking the box enables the class-count box and sets habilito_modificar, which
    ''' tb_no_clases_p1_TextChanged needs before it treats text edits as changes. Unchecking
    ''' disables the box and returns focus to the tracked grid cell. habilito_modificar is not
    ''' cleared here.
    ''' </summary>
    Private Sub chb_no_faltas_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chb_no_faltas.CheckStateChanged

        If CType(sender, CheckBox).CheckState = CheckState.Checked Then
            tb_no_clases.Enabled = True
            tb_no_clases.Refresh()
            habilito_modificar = True
            tb_no_clases.Focus()
            tb_no_clases.SelectAll()
        Else
            tb_no_clases.Enabled = False
            tb_no_clases.Refresh()
            dgv_datos.Focus()
            dgv_datos.Rows(ren_modificando).Cells(col_modificando).Selected = True
            dgv_datos.RefreshEdit()
        End If


    End Sub

    ''' <summary>
    ''' Any cell value change made while iniciar_validacion is True enables Save and Cancel and sets
    ''' modifico; changes made before that flag is set are ignored.
    ''' </summary>
    Private Sub dgv_datos_CellValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv_datos.CellValueChanged

        If iniciar_validacion = True Then
            b_guardar.Enabled = True
            b_guardar.Refresh()
            b_cancelar.Enabled = True
            b_cancelar.Refresh()
            modifico = True
        End If 'If iniciar_validacion = True Then

    End Sub

    ''' <summary>
    ''' Works like the grid handler but also needs habilito_modificar, so text placed in
    ''' tb_no_clases before the checkbox is ticked does not mark the form as modified.
    ''' </summary>
    Private Sub tb_no_clases_p1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tb_no_clases.TextChanged
        'Hubo modificación , habilitar los botones.
        If iniciar_validacion = True AndAlso habilito_modificar = True Then
            b_guardar.Enabled = True
            b_guardar.Refresh()
            b_cancelar.Enabled = True
            b_cancelar.Refresh()
            modifico = True
        End If 'If iniciar_validacion = True Then
    End Sub

    ''' <summary>
    ''' No Handles clause ties this routine to a control here. When it is invoked, it marks the form
    ''' as modified in the same way as the grid handler.
    ''' </summary>
    Private Sub tb_no_clases_p3_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'Hubo modificación , habilitar los botones.
        If iniciar_validacion = True Then
            b_guardar.Enabled = True
            b_guardar.Refresh()
            b_cancelar.Enabled = True
            b_cancelar.Refresh()
            modifico = True
        End If 'If iniciar_validacion = True Then
    End Sub

    Private Sub tb_no_clases_p2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        'Hubo modificación , habilitar los botones.
        If iniciar_validacion = True Then
            b_guardar.Enabled = True
            b_guardar.Refresh()
            b_cancelar.Enabled = True
            b_cancelar.Refresh()
            modifico = True
        End If 'If iniciar_validacion = True Then


    End Sub



#Region "No de Clases Impartidas Erroneamente Sin Parcial, se completa la información"
    ''' <summary>
    ''' Copies the act number and date from the row into the ByRef arguments only when each column
    ''' holds a real value. Otherwise the caller's current values stay as they are, so the caller's
    ''' starting values act as defaults.
    ''' </summary>
    Private Sub Regresa_No_Fecha_Acta(ByRef no_acta As String, ByRef fecha_acta As String, ByVal row As DataRow)
        If Not row("numero_acta") Is Nothing AndAlso Not row("numero_acta") Is DBNull.Value Then
            no_acta = row("numero_acta")
        End If
        If Not row("fecha_acta") Is Nothing AndAlso Not row("fecha_acta") Is DBNull.Value Then
            fecha_acta = row("fecha_acta")
        End If
    End Sub

#Region "Eventos para los datos del acta "

    ''' <summary>
    ''' Save follows the length of the act number: more than three characters enables it, so "1234"
    ''' enables Save, while "123" or empty text disables it even when other changes are pending.
    ''' </summary>
    Private Sub tb_no_acta_regular_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tb_no_acta.TextChanged
        If iniciar_validacion = True Then
            If CType(sender, TextBox).Text <> "" Then
                If CType(sender, TextBox).Text.Length > 3 Then
                    b_guardar.Enabled = True
                    b_guardar.Refresh()
                Else
                    b_guardar.Enabled = False
                    b_guardar.Refresh()
                End If

            Else
                b_guardar.Enabled = False
                b_guardar.Refresh()
            End If 'If CType(sender, TextBox).Text <> "" Then
        End If
    End Sub


    ''' <summary>
    ''' Handles value and mouse-capture changes of both pickers, so Save follows the Checked state
    ''' of whichever picker raised the event. Unchecking either picker disables Save, and the Save
    ''' handler checks both pickers again anyway.
    ''' </summary>
    Private Sub dt_fecha_acta_regular_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtp_fecha_aplicacion.ValueChanged, dtp_fecha_entrega.ValueChanged, dtp_fecha_aplicacion.MouseCaptureChanged, dtp_fecha_entrega.MouseCaptureChanged
        If iniciar_validacion = True Then
            If CType(sender, DateTimePicker).Checked Then
                b_guardar.Enabled = True
                b_guardar.Refresh()
            Else
                b_guardar.Enabled = False
                b_guardar.Refresh()
            End If 'If CType(sender, DateTimePicker).Checked Then
        End If

    End Sub

#End Region

#End Region

    ''' <summary>
    ''' Calculate button. Outside faculty "009", after confirmation it finds the kardex ponderation,
    ''' counts debtors and calls Calcular_Promedio on tables 1 and 0 of ds_datos. Optional subjects
    ''' (CP_OPTATIVA) also need a nonzero ponderation and a valid partial count from the kardex.
    ''' Faculty "009" calculates only for ordinary-partial or ordinary exam types, through
    ''' Calcular_Promedio_Ordinario. A non-empty result message is shown with an Error icon when
    ''' promedio is False and an Asterisk icon otherwise.
    ''' </summary>
    Private Sub b_calcular_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_calcular.Click
        Dim mensaje As String
        Dim promedio As Boolean
        Dim DS_ponderaciones_Kardex As DataSet 'Tratados del caso de la ponderación técnica
        Dim cadena_mensaje As String = String.Empty

        'Se calcula un promedio de parciales a partir de las calificaciones obtenidas en cada uno de los parciales.
        If iniciar_validacion = True Then
            mensaje = ""
            promedio = True
            '''''''''''''''''''''''''''''''''''''''''''''''''''''
            'Revisar si hay tablas para guardar los datos.
            If Not ds_datos Is Nothing AndAlso ds_datos.Tables.Count > 0 Then
                If facultad <> "009" Then
                    '''''''''''''''''''''''''''''''''''''''''''''''''''''
                    '
                    ' IMPORTANTE:
                    '
                    '   1.  Converge todas las Escuelas y/o Facultades por el cálculo del PROMEDIO.
                    '
                    '   2.  SOLO FACULTAD DE MEDICINA ("009") realizará una PONDERACION DE CALIFICACIONES.
                    '

                    If MessageBox.Show("¿ Está seguro que desea CALCULAR EL PROMEDIO ?", "PREGUNTA", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        DS_ponderaciones_Kardex = Nothing
                        ' Queries each kardex subject key in order and stops at the first whose
                        ' first result cell is nonzero. If no key matches, DS_ponderaciones_Kardex
                        ' keeps the last query's result; with an empty key list it stays Nothing.
                        For j As Short = 0 To lclave_materia_kardex_ponderacion.Count - 1 Step 1
                            DS_ponderaciones_Kardex = OBJ_COMUNES_CALIF.Consulta_PonderacionesxParcial_BD(clave_ciclo_escolar, periodo, clave_grupo, clave_materia, rpe_profesor, cadena_mensaje, CType(Me.lclave_materia_kardex_ponderacion.Item(j), String), My.Settings.conexion)
                            If DS_ponderaciones_Kardex IsNot Nothing AndAlso DS_ponderaciones_Kardex.Tables(0).Rows(0).Item(0) <> 0 Then
                                Exit For
                            End If
                        Next 'For j As Short = 0 To lclave_materia_kardex_ponderacion.Count - 1 Step 1

                        If obj_caso_ponderacion = Comunes.CASOS_PONDERACION.CP_OPTATIVA Then
                            ' For optional subjects, a zero ponderation stops the calculation
                            ' before anything is averaged.
                            If DS_ponderaciones_Kardex IsNot Nothing AndAlso DS_ponderaciones_Kardex.Tables(0).Rows(0).Item(0) = 0 Then
                                MessageBox.Show("No fué encontrada la ponderación registrada.", "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Exit Sub
                            End If 'If DS_ponderaciones_Kardex IsNot Nothing AndAlso DS_ponderaciones_Kardex.Tables(0).Rows(0).Item(0) = 0 Then

                            'Validar la ponderación y obtener el número de parciales del kardex 
                            Dim num_parciales_kardex As New ArrayList
                            ' ValidarPonderacionxNumeroParciales fills num_parciales_kardex. A
                            ' non-empty message means the ponderation does not fit the partials,
                            ' and the calculation stops.
                            cadena_mensaje = OBJ_COMUNES_CALIF.ValidarPonderacionxNumeroParciales(DS_ponderaciones_Kardex, num_parciales_kardex)
                            If cadena_mensaje <> "" Then
                                MessageBox.Show(cadena_mensaje, "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Exit Sub
                            End If 'If cadena_mensaje <> "" Then

                            'Obtener los morosos que esten en la captura
                            If verificaCiclo() Then
                                ' Before each calculation, numMorosos is set from table 16 against
                                ' table 0 when verificaCiclo is True and reset to 0 otherwise.
                                numMorosos = regresaMorosos(ds_datos.Tables(16), ds_datos.Tables(0))
                            Else
                                numMorosos = 0
                            End If
                            'Calcular Promedio.
                            mensaje = Calcular_Promedio(ds_datos.Tables(1), ds_datos.Tables(0), parcialesxmateria, DS_Ponderaciones, promedio, OBJ_COMUNES_CALIF, obj_caso_ponderacion, num_parciales_kardex, DS_ponderaciones_Kardex.Tables(5))



                        Else  'If obj_caso_ponderacion = Comunes.CASOS_PONDERACION.CP_OPTATIVA Then
                            'Obtener los morosos que esten en la captura
                            If verificaCiclo() Then
                                numMorosos = regresaMorosos(ds_datos.Tables(16), ds_datos.Tables(0))
                            Else
                                numMorosos = 0
                            End If

                            ' Non-optional cases pass Nothing for the kardex partial counts and
                            ' the kardex table.
                            mensaje = Calcular_Promedio(ds_datos.Tables(1), ds_datos.Tables(0), parcialesxmateria, DS_Ponderaciones, promedio, OBJ_COMUNES_CALIF, obj_caso_ponderacion, Nothing, Nothing)
                        End If

                        ' Save is enabled when the calculation returns no message. The promedio
                        ' check after this one wins when both apply, so an empty message with
                        ' promedio False leaves Save disabled.
                        If mensaje = "" Then
                            b_guardar.Enabled = True
                            b_guardar.Refresh()
                        End If 'If mensaje = "" Then

                        If promedio = False Then
                            b_guardar.Enabled = False
                            b_guardar.Refresh()
                        End If 'If promedio = False Then

                    Else
                        'No deja seguir con el proceso de PROMEDIADO.
                    End If

                Else
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''
                    'COMPLETAR PARA MEDICINA EXAMEN ORDINARIO.
                    '
                    '   FACULTAD DE MEDICINA =  009
                    '
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''

                    If (ordinario AndAlso obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.EO_PAR) OrElse (obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.EO_ORD) Then
                        'Verificar si el Propósito "Ordinario" del Parcial es DICTAMEN ó CALIFICACION.
                        Dim mensaje_aux As String = ""
                        ' The prompt wording depends on the type: EO_PAR asks about the partial
                        ' average and EO_ORD about the ponderation. When ordinario is False, the
                        ' suffix stays empty.
                        If obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.EO_PAR AndAlso ordinario Then
                            mensaje_aux = "el PROMEDIO PARCIAL ?"

                        ElseIf obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.EO_ORD AndAlso ordinario Then
                            mensaje_aux = "la PONDERACION DE CALIFICACIONES ?"
                        End If

                        If MessageBox.Show("¿ Esta seguro que desea generar " & mensaje_aux, "PREGUNTA", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                            ' Runs only after a Yes answer. The returned message is reported by
                            ' the shared block below, with the same icon rule as the other
                            ' faculties.
                            mensaje = Calcular_Promedio_Ordinario(ds_datos.Tables(1), ds_datos.Tables(0), parcialesxmateria, ordinario, facultad, obj_tipo_examen, lclave_materia_kardex_ponderacion, plan, carrera)
                        End If
                    End If
                End If 'If facultad <> "009" Then

                If mensaje <> "" Then
                    If promedio = False Then
                        MessageBox.Show(mensaje, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Else
                        MessageBox.Show(mensaje, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                    End If 'If promedio = False Then
                End If 'If mensaje <> "" Then

            Else
                MessageBox.Show(mensaje, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If 'If Not ds_datos Is Nothing AndAlso ds_datos.Tables.Count > 0 Then

        End If
    End Sub 'Recalcular promedios al modificar las ponderaciones

    ''' <summary>
    ''' Keeps a tally of counters as Points, with X holding the counter value and Y the number of
    ''' times it was seen; a Nothing list is created first. For example, with [(3,1),(5,2)],
    ''' contador 5 gives [(3,1),(5,3)] and contador 7 appends (7,1).
    ''' </summary>
    Private Sub Buscar_Dato_Arreglo(ByRef arreglo_contadores_menos As ArrayList, ByVal contador As Short)
        Dim dt_aux As New Point

        'Buscar contador en arreglo :: Contador
        If arreglo_contadores_menos Is Nothing OrElse arreglo_contadores_menos.Count = 0 Then
            'no existe aún, agregar elemento
            If arreglo_contadores_menos Is Nothing Then
                arreglo_contadores_menos = New ArrayList
            End If
            arreglo_contadores_menos.Add(New Point(contador, 1))
        Else

            'buscar contador
            For jj As Short = 0 To arreglo_contadores_menos.Count - 1 Step 1
                ' Point is a value type, so changing dt_aux would not update the list; the entry
                ' is replaced with a new Point instead.
                dt_aux = CType(arreglo_contadores_menos.Item(jj), Point)

                If dt_aux.X = contador Then
                    'Si existe el contador, sumar uno
                    arreglo_contadores_menos.Item(jj) = New Point(dt_aux.X, dt_aux.Y + 1)
                    Exit For
                Else
                    ' Appended only once the last entry has not matched either, whatever the order.
                    If jj = arreglo_contadores_menos.Count - 1 Then
                        'No existe, Agregar el elemento nuevo.
                        arreglo_contadores_menos.Add(New Point(contador, 1))
                        Exit For
                    End If 'If jj = arreglo_contadores_menos.Count - 1 Then
                End If 'If dt_aux.X = contador Then
            Next 'For jj As Short = 0 To arreglo_contadores_menos.Count - 1 Step 1
        End If 'If arreglo_contadores_menos Is Nothing OrElse arreglo_contadores_menos.Count = 0 Then
    End Sub

End Class
