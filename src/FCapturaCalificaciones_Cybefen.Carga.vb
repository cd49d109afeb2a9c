' Loads the grade-capture data for one group and subject, builds the grid, and manages capture,
' keyboard validation, closing, cancel and save for the grade form. Cargar_Datos fills the form's
' fields and ByRef outputs from a DataSet whose tables are read by fixed position.
' Cargar_DatagridView then calls Preparar_Datos to build and fill the grid, and
' Codigo_Iniciar_Captura picks the starting cell and opens a column for editing. While
' iniciar_validacion is True, Codigo_ProcessCmdKey validates the current cell on Enter, Up, Down
' and Escape and moves the current row, and Codigo_b_guardar saves. The current cell is tracked in
' col_modificando and ren_modificando, and the exit reason in salirr; Codigo_FormClosing reads
' salirr to decide whether closing is allowed.
Imports Comunes = ComunesCalif.Comunes
Imports System.Data.SqlClient

Partial Public Class FCapturaCalificaciones_Cybefen
    Inherits System.Windows.Forms.Form

#Region "Variables Globales"

#End Region

#Region "Codigo Cargar Datos"
    ''' <summary>
    ''' Returns True only when every lookup succeeds, so callers must not use the ByRef outputs
    ''' after a False result. Several parameters, such as obj_tipo_examen, share names with form
    ''' fields; inside this method the bare name means the parameter, and only a Me. prefix reaches
    ''' the field. DS_Datos is replaced by the query result, and its tables are read by position: 0
    ''' for the capture rows, 4 for area and department, 5 for class counts, 6 for enrolments, 7 for
    ''' absences, 8 for the social-service level and 9 for exams per partial.
    ''' </summary>
    Private Function Cargar_Datos(ByRef DS_Datos As DataSet,
                          ByVal clave_ciclo_escolar As String,
                          ByVal perido As String,
                          ByVal clave_grupo As String,
                          ByVal clave_materia As String,
                          ByRef area_materia As Integer,
                          ByRef no_clases_p1 As Short,
                          ByRef mostrar_dialgo As Boolean,
                          ByRef no_clases_impartidas As Short,
                          ByRef departamento As Short,
                          ByRef nivel_servicio_social As Short,
                          ByVal ordinario As Boolean,
                          ByRef obj_tipo_examen As Short,
                          ByRef existen_parciales As Comunes.HAY_PARCIALES,
                          ByRef publicada_promedio_parcial As Boolean,
                          ByRef publicada_parcial_ordinario As Boolean,
                          ByRef publicada As Boolean,
                          ByRef DT_Ingles As DataTable,
                          ByVal OBJ_COMUNES_CALIF As Comunes) As Boolean

        sqlconexion = New SqlClient.SqlConnection(My.Settings.conexion.ToString)
        ''®''Se localiza la clave del ciclo escolar en turno
        DS_Datos = OBJ_COMUNES_CALIF.Consulta_Capturas_BD(clave_ciclo_escolar, perido, clave_grupo, clave_materia, captura_calificacion, If(ordinario, 1, 0), My.Settings.conexion)
        ''®''Verificamos que existen datos
        If DS_Datos Is Nothing OrElse DS_Datos.Tables(0).Rows.Count = 0 Then
            ' The exit reason is set before Close, so Codigo_FormClosing, which cancels the close
            ' only while salirr is NO_DEFINIDO, lets the form close.
            salirr = Comunes.SALIDA.SIN_DATOS
            Me.Close()
            Return False
        End If
        ' A missing or empty English-key table is treated the same as missing capture data, and
        ' the form closes.
        DT_Ingles = OBJ_COMUNES_CALIF.Regresa_Claves_Ingles_TE(My.Settings.conexion)
        If DT_Ingles Is Nothing OrElse DT_Ingles.Rows.Count = 0 Then
            salirr = Comunes.SALIDA.SIN_DATOS
            Me.Close()
            Return False
        End If
        ''®''Se determina el area a la que pertenece
        If Not Regresa_Area(DS_Datos.Tables(4), area_materia) Then
            Return False
        End If
        ' The department comes from the first row of table 4, the same table that Regresa_Area has
        ' just read.
        If DS_Datos.Tables(4) IsNot Nothing AndAlso DS_Datos.Tables(4).Rows.Count > 0 Then
            departamento = DS_Datos.Tables(4).Rows(0)("clave_departamento")
        Else
            Return False
        End If
        ''®''Codigo agregado para identificar el Tipo de servicio social
        If Not OBJ_COMUNES_CALIF.Regresa_NivelServicioSocial(DS_Datos.Tables(8), nivel_servicio_social) Then
            Return False
        End If
        '®''Se determina el numero de examenes 
        If facultad = "092" Then
            parcialesxmateria = OBJ_COMUNES_CALIF.ObtenerNumeroParciales(CInt(clave_materia), plan, CInt(carrera), My.Settings.conexion.ToString)
        Else
            If Not Regresa_NumeroExamenesxParcial(DS_Datos.Tables(9), parcialesxmateria) Then
                Return False
            End If
        End If
        ' Only Nothing is rejected here; an empty study-plan table still lets loading continue.
        DT_plan_estudios = OBJ_COMUNES_CALIF.Consulta_MateriasxPlaneEstudioxCarreraxPlan_TE(carrera, plan, My.Settings.conexion)
        If DT_plan_estudios Is Nothing Then
            Return False
        End If
        'la validacion es tipo= normal 
        'tiene promedio parcial
        existen_parciales = OBJ_COMUNES_CALIF.Regresa_HayParciales(DS_Datos, parcialesxmateria)
        ' The class-count and exam-type outputs are handed over together with table 5. Unlike the
        ' steps around it, no result is checked here.
        Regresa_No_Clases_Parciales(DS_Datos.Tables(5), no_clases_p1, obj_tipo_examen)
        ' Empty absence and enrolment tables are stored as Nothing, so later code only has to test
        ' for Nothing and not also for zero rows.
        If DS_Datos.Tables(7) IsNot Nothing AndAlso DS_Datos.Tables(7).Rows.Count > 0 Then
            DT_Faltas = DS_Datos.Tables(7)
        Else
            DT_Faltas = Nothing
        End If
        If DS_Datos.Tables(6) IsNot Nothing AndAlso DS_Datos.Tables(6).Rows.Count > 0 Then
            DT_Inscripciones = DS_Datos.Tables(6)
        Else
            DT_Inscripciones = Nothing
        End If
        ' The initial exam-type adjustment applies only to ordinary capture. Non-ordinary capture
        ' instead shows the partials dialog.
        If ordinario Then obj_tipo_examen = Ajustar_Obj_Tipo_Examen_inicial(obj_tipo_examen)
        If Not ordinario Then
            ' The dialog receives Me.obj_tipo_examen and Me.no_clases_p1, the form fields, not the
            ' parameters of the same name that were set above.
            Mostrar_Diagolo_NumeroParciales(parcialesxmateria, mostrar_dialgo, no_clases_impartidas, ordinario, Me.lab_no_clases, Me.tb_no_clases, Me.chb_no_faltas, Me.obj_tipo_examen, Me.no_clases_p1)
        End If
        Return True
    End Function

#End Region

#Region "Codio Preparar Datos"
    ''' <summary>
    ''' The order matters: columns are created first, the table is then filled from the DataSet, the
    ''' publication state is checked, and only then is the grid finished. If the publication check
    ''' fails, the method returns False before Finaliza_Configuracion_DataGridView runs, so the grid
    ''' is left unconfigured.
    ''' </summary>
    Private Function Preparar_Datos(ByRef dgv_datos As DataGridView,
                             ByVal clave_ciclo_escolar As String,
                             ByVal periodo As String,
                             ByVal clave_grupo As String,
                             ByVal clave_materia As String,
                             ByVal area_materia As Integer,
                             ByVal DS_dATOS As DataSet,
                             ByRef no_acta_ord As String,
                             ByRef fecha_acta_ord As String,
                             ByVal parcialesxmateria As Short,
                             ByVal facultad As String,
                             ByRef existen_calificaciones As Boolean,
                             ByVal ordinario As Boolean,
                             ByRef existe_parcial_ordinario As Boolean,
                             ByRef existe_promedio_parcial As Boolean,
                             ByRef existe_ordinario As Boolean,
                             ByRef existe_parciales As Boolean,
                             ByRef existe_parcial_extraordinario As Boolean) As Boolean
        Dim DT_LLENADO As DataTable

        ''®''Creación de columnas para el datagridview de datos
        DT_LLENADO = Crea_DataGridView(dgv_datos, parcialesxmateria)
        ' The exam type passed here is the form field Me.obj_tipo_examen cast to the medicine
        ' exam-type enum. The existe_* flags and the act number and date come back through the
        ' ByRef arguments.
        DT_LLENADO = LLena_DT_datagrid(DT_LLENADO, DS_dATOS, CType(Me.obj_tipo_examen, Comunes.TIPOSEXAMEN_MEDICINA), existen_calificaciones, no_acta_ord, fecha_acta_ord, facultad, parcialesxmateria, ordinario, existe_parcial_ordinario, existe_promedio_parcial, existe_ordinario, existe_parciales, existe_parcial_extraordinario, dgv_datos)
        '®''Regresa si todas las calificaciones estan pendientes de publicar
        If (Estan_Pendientes_Publicar(existen_calificaciones, DS_dATOS, obj_tipo_examen, ordinario) = False) Then
            Return False
        End If
        ''®''Se agregan los parametros al datagridview
        dgv_datos = Finaliza_Configuracion_DataGridView(DT_LLENADO, dgv_datos)
        Return True
    End Function
#End Region
#Region "Cargar DAtosgridview"

    ''' <summary>
    ''' Points the form's own dgv_datos at the caller's grid, fills it through Preparar_Datos, and
    ''' copies the resulting reference back. The classes-taught dialog is shown only if preparation
    ''' succeeded.
    ''' </summary>
    Private Function Cargar_DatagridView(ByRef datagridview_datos As DataGridView,
                              ByRef col_modificando As Short,
                              ByRef ren_modificando As Short,
                              ByRef iniciar_validacion As Boolean,
                              ByRef salirr As Comunes.SALIDA,
                              ByRef invalidar As Boolean,
                              ByRef area_materia As Integer,
                              ByRef modifico As Boolean,
                              ByVal DS_Datos As DataSet,
                              ByRef no_clases_impartidas As Short,
                              ByRef no_clases_p1 As Short,
                              ByVal mostrar_dialogo As Boolean,
                              ByRef no_acta_ord As String,
                              ByRef fecha_acta_ord As String,
                              ByVal parcialesxmateria As Short,
                              ByVal ordinario As Boolean,
                              ByVal facultad As String,
                              ByRef existen_calificaciones As Boolean,
                              ByRef existe_parcial_ordinario As Boolean,
                              ByRef existe_promedio_parcial As Boolean,
                              ByRef existe_ordinario As Boolean,
                              ByRef existe_parciales As Boolean,
                              ByRef existe_parcial_extraordinario As Boolean,
                              ByVal clave_ciclo_escolar As String,
                              ByVal periodo As String,
                              ByVal clave_materia As String,
                              ByVal clave_grupo As String,
                              ByVal obj_tipo_examen As Comunes.TIPOSEXAMEN_MEDICINA) As Boolean
        Dim bandera As Boolean

        ' dgv_datos is not a parameter here, so this assigns the form field. Preparar_Datos then
        ' works on that field through ByRef.
        dgv_datos = datagridview_datos
        bandera = Preparar_Datos(dgv_datos, clave_ciclo_escolar, periodo, clave_grupo, clave_materia, area_materia, DS_Datos, no_acta_ord, fecha_acta_ord, parcialesxmateria, facultad, existen_calificaciones, ordinario, existe_parcial_ordinario, existe_promedio_parcial, existe_ordinario, existe_parciales, existe_parcial_extraordinario)
        If Not bandera Then
            Return False
        End If
        ' Preparar_Datos may have replaced the reference, so it is written back to the caller's
        ' variable.
        datagridview_datos = dgv_datos

        '®''Mostramos el dialogo de clases impartidas
        Mostrar_Dialogo_NoClases(mostrar_dialogo, ordinario, obj_tipo_examen, iniciar_validacion, no_clases_impartidas, no_clases_p1)
        Return True
    End Function

#End Region

#Region "Codigo Asignar clases impartidas"
    ''' <summary>
    ''' Codigo para Asignar No Clases Impartidas
    ''' </summary>
    Private Sub Asignar_Clases_Impartidas(ByVal obj_tipo_examen As Comunes.TIPOSEXAMEN_MEDICINA)
        ' The Short field no_clases_impartidas is converted implicitly to text. Refresh repaints
        ' the box at once instead of waiting for the next paint cycle.
        tb_no_clases.Text = no_clases_impartidas
        tb_no_clases.Refresh()
    End Sub
#End Region
#Region "Codigo Iniciar Captura"
    ''' <summary>
    ''' Opens column col_habilitar for capture and selects its first usable row. If the grid has no
    ''' rows, the form is closed as having no data instead.
    ''' </summary>
    Private Sub Codigo_Iniciar_Captura(ByVal col_habilitar As COLUMNAS, ByRef iniciar_validacion As Boolean, ByRef dgv_datos As DataGridView, ByRef col_modificando As Short, ByRef ren_modificando As Short, ByVal no_clases_impartidas As Short)
        Dim bandera As Boolean
        col_modificando = col_habilitar ''Columna Activa
        ' Every capture starts from row 0 before any search is done.
        ren_modificando = 0
        ''®Validamos que existan renglones cargados
        If dgv_datos.Rows.Count > 0 Then
            ''®''Buscamos la primer columna existente para iniciar la captura
            If facultad = "020" OrElse facultad = "009" OrElse facultad = "092" Then
                Dim renglon_borrar As Short
                renglon_borrar = ren_modificando
                bandera = False
                ' The counter i only limits the number of passes. The row actually examined is
                ' renglon_borrar, which starts at ren_modificando, so the scan covers each row
                ' once.
                For i As Short = 0 To dgv_datos.RowCount - 1
                    If dgv_datos.Rows(renglon_borrar).Cells(col_habilitar).Value IsNot DBNull.Value AndAlso dgv_datos.Rows(renglon_borrar).Cells(col_habilitar).Value.ToString.Trim <> "SD" Then
                        bandera = True
                        Exit For
                    Else
                        If dgv_datos.Rows(renglon_borrar).Cells(col_habilitar).Value Is DBNull.Value Then
                            bandera = True
                            Exit For
                        End If
                    End If
                    renglon_borrar += 1
                Next

                If bandera Then
                    ren_modificando = renglon_borrar
                Else
                    ren_modificando = 0
                End If
                dgv_datos.Rows(ren_modificando).Cells(col_habilitar).Selected = True
            Else
                dgv_datos.Rows(ren_modificando).Cells(col_habilitar).Selected = True
            End If
            dgv_datos.Focus()
            ' For faculty "092" the whole column stays read-only; for the others it becomes
            ' editable.
            If Me.facultad = "092" Then
                dgv_datos.Columns(col_habilitar).ReadOnly = True
            Else
                dgv_datos.Columns(col_habilitar).ReadOnly = False
            End If

            ' For the FP5 column, each row whose value is not "SD" is made editable cell by cell.
            ' These rows are read through the form field Me.dgv_datos.
            If col_habilitar = COLUMNAS.FP5 Then
                For ren = 0 To Me.dgv_datos.Rows.Count - 1
                    If Me.dgv_datos.Rows(ren).Cells(col_habilitar).Value.ToString.Trim <> "SD" Then
                        Me.dgv_datos.Rows(ren).Cells(col_habilitar).ReadOnly = False
                    End If
                Next
            End If
        Else
            ' A grid with no rows here is treated as an unexpected state. The user is told, and
            ' the form closes with the no-data exit reason so the closing guard does not block it.
            MessageBox.Show("Ocurrió un error no controlado", "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            salirr = Comunes.SALIDA.SIN_DATOS
            Me.Close()
            Exit Sub
        End If
        ' The caller's flag is set before the first text-box assignment. The field
        ' Me.iniciar_validacion is held False while the cancel button is disabled and repainted,
        ' then set back to True, so validation is on when the method returns.
        iniciar_validacion = True
        '®Generamos la primera validacion 
        Asignar_Clases_Impartidas(obj_tipo_examen)
        Me.iniciar_validacion = False
        ''®Desactivamos el boton de cancelara mientras no se guarde la primera validacion
        b_cancelar.Enabled = False
        b_cancelar.Refresh()
        Me.iniciar_validacion = True
    End Sub
#End Region

#Region "Codigo FormClosing"
    ''' <summary>
    ''' Blocks closing while no exit reason has been set, which is the case when the user tries to
    ''' close the window directly instead of using the form's exit button.
    ''' </summary>
    Private Sub Codigo_FormClosing(ByVal sender As Object, ByRef e As System.Windows.Forms.FormClosingEventArgs, ByVal salirr As Comunes.SALIDA, ByVal obj_tipo_examen As Comunes.TIPOSEXAMEN_MEDICINA, ByRef dgv_datos As DataGridView)
        If salirr = Comunes.SALIDA.NO_DEFINIDO Then
            MsgBox("USE EL BOTÓN SALIR DEL FORMULARIO", MsgBoxStyle.Information, " BOTÓN NO DISPONIBLE")
            e.Cancel = True
            ' The selection is restored only when an exam type is defined. It uses the form fields
            ' ren_modificando and col_modificando, so those must point at an existing cell.
            If obj_tipo_examen <> Comunes.TIPOSEXAMEN_MEDICINA.NO_DEFINIDO Then
                dgv_datos.Rows(ren_modificando).Cells(col_modificando).Selected = True
                dgv_datos.Focus()
                dgv_datos.RefreshEdit()
            End If
        End If
    End Sub
#End Region

#Region "Codigo ProcessCmdKey"
    ''' <summary>
    ''' Decides what a keystroke does while capture is active. The method returns INCORRECTO if the
    ''' grid neither has focus nor is being edited, or if no exam type is set. It returns NO_EJECUTA
    ''' after Up, Down or Enter have moved the row or finished the last row. Every other case,
    ''' including a failed validation, returns CORRECTO. If iniciar_validacion is False or the grid
    ''' is empty, the key is ignored and CORRECTO is returned.
    ''' </summary>
    Private Function Codigo_ProcessCmdKey(ByRef dgv_datos As DataGridView, ByRef col_modificando As Short, ByRef ren_modificando As Short, ByVal obj_areas As AREAS, ByRef area_materia As Integer, ByRef iniciar_validacion As Boolean, ByVal msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys, ByRef obj_tipo_examen As Comunes.TIPOSEXAMEN_MEDICINA, ByVal clave_ciclo_escolar As String, ByVal periodo As String, ByVal clave_materia As String, ByVal clave_grupo As String, ByVal rpe_profesor As String, ByVal captura_calificacion As String, ByVal tb_no_acta As TextBox, ByVal dt_fecha_acta As DateTimePicker, ByRef lab_guardando As Label, ByRef modifico As Boolean, ByRef obj_tipo_validacion As Comunes.TIPO_VALIDACION, ByRef departamento As Short, ByRef nivel_servicio_social As Short, ByVal nivel_materia As Short, ByVal DT_Ingles As DataTable) As RET_VAL
        ''®''Se verifica que exista el control
        If iniciar_validacion Then
            Dim bandera As Boolean = True
            If dgv_datos IsNot Nothing AndAlso dgv_datos.RowCount > 0 Then
                If Not dgv_datos.Focused AndAlso Not dgv_datos.IsCurrentCellInEditMode Then
                    Return RET_VAL.INCORRECTO
                End If
                '®Se valida que existan
                If obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.NO_DEFINIDO Then
                    Return RET_VAL.INCORRECTO
                End If
                Select Case keyData
                    ' These navigation keys only set the form field invalidar, with no cell
                    ' validation.
                    Case Keys.Tab, Keys.PageDown, Keys.PageUp, Keys.End, Keys.Home, Keys.Left, Keys.Right
                        invalidar = True
                    Case Keys.Enter, Keys.Up, Keys.Down, Keys.Escape
                        ' Enter, Up, Down and Escape first validate the current cell. Only a
                        ' CORRECTO result lets the row index move; a failure clears the bad cell
                        ' instead.
                        If ValidarDatos(iniciar_validacion, dgv_datos, obj_areas, area_materia, col_modificando, ren_modificando, obj_tipo_validacion, obj_tipo_examen, departamento, nivel_servicio_social, nivel_materia, clave_materia, bandera, DT_Ingles) = RET_VAL.CORRECTO Then
                            ''®Validamos que no se salga de los renglones
                            If keyData = Keys.Up Then
                                ' Up at row 0 would go to row -1, so the method returns without
                                ' moving.
                                If ren_modificando - 1 < 0 Then
                                    Return RET_VAL.NO_EJECUTA
                                End If
                                ren_modificando -= 1
                            Else
                                If keyData = Keys.Down Then
                                    ' With 10 rows and the cursor on row 9, 9+1 > 9 takes this
                                    ' last-row path. On row 3, 4 > 9 is False, so ren_modificando
                                    ' simply becomes 4.
                                    If ren_modificando + 1 > dgv_datos.RowCount - 1 Then
                                        ' "-1" means "nothing to write back". It stays "-1" when
                                        ' the cell is DBNull or when the column holds absences, so
                                        ' in those cases the cell keeps its text.
                                        Dim valor As String = "-1"
                                        If Not Es_Faltas(col_modificando, Me.ordinario) Then
                                            If dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value IsNot DBNull.Value Then
                                                valor = OBJ_COMUNES_CALIF.Formatear_Calificacion_WEB(CStr(dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value), Me.facultad, CType(Me.obj_tipo_examen, Comunes.TIPOSEXAMEN_MEDICINA), Me.ordinario, True)
                                            End If

                                            If valor <> "-1" Then
                                                dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value = valor
                                            End If
                                        End If

                                        ' On the last row there is no next row to move to, so the
                                        ' whole row is validated here, and the validation flag is
                                        ' then forced back on whatever that call did to it.
                                        ValidarRenglon_Faltas_o_Parciales(obj_tipo_examen, dgv_datos, ren_modificando, col_modificando, obj_tipo_validacion, iniciar_validacion, "DOWN", bandera, ordinario)
                                        iniciar_validacion = True
                                        ''Se envia el mensaje para renovar el aspectoo de la celda
                                        If dgv_datos.Focused Then
                                            ' After the key is sent, the selection is put back on
                                            ' the last row explicitly, so the highlighted cell
                                            ' matches ren_modificando.
                                            SendKeys.Send("{UP}")
                                            dgv_datos.Rows(ren_modificando).Cells(col_modificando).Selected = True
                                            dgv_datos.Focus()
                                        End If
                                    Else
                                        ''®Validamos que no se salga de los renglones 


                                        ren_modificando += 1
                                    End If
                                    Return RET_VAL.NO_EJECUTA
                                End If
                                If keyData = Keys.Enter Then
                                    ' Enter on the last row follows the same path as Down, with
                                    ' one extra step when the formatted grade is written back.
                                    If ren_modificando + 1 > dgv_datos.RowCount - 1 Then
                                        Dim valor As String = "-1"

                                        If Not Es_Faltas(col_modificando, Me.ordinario) Then
                                            If dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value IsNot DBNull.Value Then
                                                valor = OBJ_COMUNES_CALIF.Formatear_Calificacion_WEB(CStr(dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value), Me.facultad, CType(Me.obj_tipo_examen, Comunes.TIPOSEXAMEN_MEDICINA), Me.ordinario, True)
                                            End If
                                            If valor <> "-1" Then
                                                dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value = valor
                                                '® //Agregado seguimiento de revision refs #12807
                                                If (Me.facultad = "020" OrElse Me.facultad = "009" OrElse Me.facultad = "092") AndAlso Me.ordinario AndAlso (Me.obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.ORDINARIO_PONDERADO OrElse Me.obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.EXTRAORDINARIO OrElse Me.obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.ESPECIAL) Then
                                                    ' The shared helper object is created on demand, so
                                                    ' the lookup below cannot fail on a Nothing
                                                    ' reference.
                                                    If OBJ_COMUNES_CALIF Is Nothing Then OBJ_COMUNES_CALIF = New Comunes
                                                    If Me.facultad <> "009" Then
                                                        dgv_datos.Rows(ren_modificando).Cells(col_modificando + 1).Value = OBJ_COMUNES_CALIF.Regresa_TipoSDxCalificacion(valor, Nothing)
                                                    End If
                                                End If
                                                ' RefreshEdit redraws the cell being edited, so the
                                                ' values written in code show without leaving the
                                                ' cell.
                                                dgv_datos.RefreshEdit()
                                            End If
                                        End If

                                        ValidarRenglon_Faltas_o_Parciales(obj_tipo_examen, dgv_datos, ren_modificando, col_modificando, obj_tipo_validacion, iniciar_validacion, "DOWN", bandera, ordinario)
                                        iniciar_validacion = True
                                        ''Se envia el mensaje para renovar el aspectoo de la celda
                                        If dgv_datos.Focused Then
                                            SendKeys.Send("{UP}")
                                            dgv_datos.Rows(ren_modificando).Cells(col_modificando).Selected = True
                                            dgv_datos.Focus()
                                        End If
                                    Else
                                        ren_modificando += 1
                                    End If
                                    Return RET_VAL.NO_EJECUTA
                                End If
                                ' Escape only runs the validation above. It leaves the row
                                ' unchanged and ends with the final CORRECTO.
                                If keyData = Keys.Escape Then
                                End If
                            End If
                        Else
                            ' After a failed validation the wrong value is cleared, and the method
                            ' still reaches the final CORRECTO without moving the row.
                            Limpiar_Celda_ValorErroneo(dgv_datos, col_modificando, ren_modificando)
                        End If
                    ' IME keys and Space are matched only so they fall through with no action.
                    Case Keys.IMEConvert
                    Case Keys.IMENonconvert
                    Case Keys.IMEAccept
                    Case Keys.IMEModeChange
                    Case Keys.Space
                End Select
            End If
        End If
        Return RET_VAL.CORRECTO
    End Function
#End Region

#Region "Codigo B_cancelar"
    Private Sub Codigo_b_cancelar(ByRef dgv_datos As DataGridView, ByVal obj_tipo_examen As Comunes.TIPOSEXAMEN_MEDICINA, ByVal clave_ciclo_escolar As String, ByVal periodo As String, ByVal clave_materia As String, ByVal clave_grupo As String, ByVal rpe_profesor As String, ByVal captura_calificacion As String, ByVal tb_no_acta As String, ByVal dt_fecha_acta As String, ByVal col_modificando As Short, ByVal ren_modificando As Short, ByRef lab_guardando As Label, ByRef modifico As Boolean, ByVal no_clases_impartidas As Short)
        ' Passes the work straight to Generales.Codigo_b_cancelar. The act number and act date
        ' received here are not forwarded.
        Generales.Codigo_b_cancelar(dgv_datos, obj_tipo_examen, clave_ciclo_escolar, periodo, clave_materia, clave_grupo, rpe_profesor, captura_calificacion, col_modificando, ren_modificando, lab_guardando, modifico, no_clases_impartidas)
    End Sub
#End Region

#Region "Codigo B_Guardar"
    ''' <summary>
    ''' Asks for confirmation, then commits the pending edit, locks the active column and saves
    ''' through Codigo_Guardar. After a successful save, each row whose partial average changed is
    ''' shaded light green. If the user declines, the current cell is reselected and False is
    ''' returned without saving.
    ''' </summary>
    Private Function Codigo_b_guardar(ByRef dgv_datos As DataGridView,
                                ByVal obj_tipo_examen As Comunes.TIPOSEXAMEN_MEDICINA,
                                ByVal clave_ciclo_escolar As String,
                                ByVal periodo As String,
                                ByVal clave_materia As String,
                                ByVal clave_grupo As String,
                                ByVal rpe_profesor As String,
                                ByVal captura_calificacion As String,
                                ByRef lab_guardando As Label,
                                ByRef modifico As Boolean,
                                ByVal DT_Inscripciones As DataTable,
                                ByVal DT_Faltas As DataTable,
                                ByVal ordinario As Boolean,
                                ByRef calificaciones_promedio_parcial As Boolean,
                                ByVal fecha_entrega_calificaciones As String,
                                ByVal chb_no_acta As CheckBox,
                                ByVal tb_no_acta As TextBox,
                                ByVal fecha_captura_acta As String,
                                ByRef hayCalificaciones As Boolean,
                                ByRef lPonderaciones_Grupos_Anteriores As ArrayList,
                                ByRef DS_CalificacionesAlumnos As DataSet,
                                ByRef ocurrio_error As Boolean,
                                ByVal fecha_aplicacion_examen As String) As Boolean
        Dim correcto As Boolean = True
        Dim mensaje As String = "¿ Está seguro(a) que desea guardar ? "
        ' The extra notice about updating last semester's group weightings is added only when that
        ' list is non-empty and the capture is ordinary with weighted-ordinary exams.
        If lPonderaciones_Grupos_Anteriores IsNot Nothing AndAlso lPonderaciones_Grupos_Anteriores.Count > 0 Then
            If ordinario AndAlso obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.ORDINARIO_PONDERADO Then
                mensaje = "A continuación, se guardarán las calificaciones de ORDINARIO PONDERADO de este semestre, y serán actualizadas las PONDERACIONES del grupo del semestre pasado." & vbCrLf & vbCrLf & mensaje
            End If
        End If

        If (MessageBox.Show(mensaje, "AVISO", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.Yes) Then
            ' sin_datos starts True and goes to Codigo_Guardar. Its value afterwards selects
            ' argument 1 or 0 for Deshabilita_Controles, on both success and failure.
            Dim sin_datos As Boolean = True
            ' EndEdit commits the value still being typed, so it is part of what gets saved.
            ' Locking the column stops further edits while the save runs.
            dgv_datos.EndEdit()
            '®''Deseleccionamos cualquier celda
            dgv_datos.ClearSelection()
            dgv_datos.Columns(col_modificando).ReadOnly = True

            ' no_clases_impartidas is the form field here, because this method has no parameter
            ' with that name.
            correcto = Codigo_Guardar(dgv_datos, obj_tipo_examen, clave_ciclo_escolar, periodo, clave_materia, clave_grupo, rpe_profesor, captura_calificacion, lab_guardando, modifico, DT_Inscripciones, DT_Faltas, ordinario, calificaciones_promedio_parcial, fecha_entrega_calificaciones, chb_no_acta, tb_no_acta, sin_datos, fecha_captura_acta, hayCalificaciones, lPonderaciones_Grupos_Anteriores, DS_CalificacionesAlumnos, fecha_aplicacion_examen, no_clases_impartidas)
            If correcto Then
                For Each row As DataGridViewRow In dgv_datos.Rows
                    If Not row.IsNewRow Then
                        Dim clave_unica As String = row.Cells("clave_unica").Value.ToString()
                        ' The before and after values are compared as strings, so "8" against
                        ' "8.0" counts as a change.
                        Dim calificacionActual As String = row.Cells("promedio_parcial").Value.ToString()


                        ' Rows are matched by clave_unica against the values captured earlier. A
                        ' row with no earlier record is never shaded.
                        Dim registroAntes = listaValoresPromedioParcialAntes.FirstOrDefault(Function(x) x.ClaveUnica = clave_unica)


                        If registroAntes IsNot Nothing AndAlso registroAntes.Calificacion <> calificacionActual Then
                            row.DefaultCellStyle.BackColor = Color.LightGreen
                        End If
                    End If
                Next
            End If
            If sin_datos Then
                Deshabilita_Controles(1)
            Else
                Deshabilita_Controles(0)
            End If
        Else
            ' Declining the save puts the selection back on the cell being captured, so capture
            ' can continue where it left off.
            dgv_datos.Rows(ren_modificando).Cells(col_modificando).Selected = True
            dgv_datos.Focus()
            dgv_datos.RefreshEdit()
            correcto = False
        End If
        Return correcto
    End Function
#End Region


End Class
