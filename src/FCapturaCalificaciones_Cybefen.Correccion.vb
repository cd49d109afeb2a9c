' Handles the correction command of the grade-capture form for the medicine weighting case. It
' reloads the captured grades, checks the registered weighting, and either sends the user to
' capture or modify that weighting or asks which exam to correct. Once an exam type is chosen, the
' click handler snapshots each row's partial average, builds per-column value lists and asks the
' grid-preparation function to blank dependent columns and unlock what may be edited. The chosen
' column, exam type and program state are then kept in form fields, and for the partial average a
' recalculation runs that may overwrite some rows with "SD". Every column position comes from
' parcialesxmateria, so the grid layout and these formulas must agree.
Option Explicit On

Imports ComunesCalif.Comunes

Partial Public Class FCapturaCalificaciones_Cybefen
    Inherits System.Windows.Forms.Form

    'Indica que la cantidad de datos que contiene la dgv

    Private Sub b_corregir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_corregir.Click
        ' Raised as soon as correction starts, whatever path follows. This handler never lowers
        ' it, so other members of the form see it true from here on.
        EntraCorregir = True
        Dim cambios_encontrados As Boolean

        ' Re-reads the captured grades for the current cycle, period, group and subject, passing 1
        ' or 0 for the ordinario flag. ds_datos is a form field, so the recalculation below and
        ' the grid preparation read these tables.
        ds_datos = OBJ_COMUNES_CALIF.Consulta_Capturas_BD(clave_ciclo_escolar, periodo, clave_grupo, clave_materia, "", IIf(ordinario = True, 1, 0), My.Settings.conexion)
        ' Sets the medicine weighting case before validation. The Sin_caso test below depends on
        ' whatever value this field holds after the call.
        obj_caso_ponderacion = CASOS_PONDERACION.Ponderacion_Medicina

        ' Passes the second and then the first table of the reloaded data to the shared
        ' validation, together with the weighting case.
        cambios_encontrados = Compartida.ValidaPonderacionCapturada_vs_ExamenesCapturados(obj_caso_ponderacion, ds_datos.Tables(1), ds_datos.Tables(0))
        cambios_encontrados = True
        ' A missing weighting case or a failed match sends the user to the weighting screen
        ' instead of correcting. Otherwise the exam-selection dialog opens.
        If obj_caso_ponderacion = CASOS_PONDERACION.Sin_caso OrElse cambios_encontrados = False Then
            Dim mensaje As String = ""

            If obj_caso_ponderacion = CASOS_PONDERACION.Sin_caso Then
                mensaje = "Para realizar una corrección es necesario tener registrada una PONDERACIÓN." & vbCrLf & vbCrLf & _
                "A continuación deberá capturarla." & vbCrLf & vbCrLf

                ' Only a Yes answer leaves this form. No returns without touching the grid and
                ' leaves EntraCorregir set.
                If MessageBox.Show(mensaje & "¿ Esta seguro(a) ?", "PREGUNTA", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    ' The weighting form receives the same context as this form plus the labels
                    ' shown on screen. The last argument is False here and True in the modify
                    ' branch, and that is the only difference between the two calls.
                    Dim objPonderacion = New Captura_Ponderacion(My.Settings.conexion, clave_ciclo_escolar, _
                        periodo, clave_materia, clave_grupo, rpe_profesor, captura_calificacion, 1, _
                        lab_materia.Text, lab_profesor.Text, lab_horario.Text, _
                        nivel_materia, parcialesxmateria, ordinario, carrera, plan, facultad, _
                        clave_grado, False)
                    ' Hides the form, records the exit reason in salirr and requests Close before
                    ' the weighting dialog is shown modally, so ShowDialog blocks inside this
                    ' handler after the close.
                    Visible = False

                    salirr = SALIDA.salir_Captura_Ponderacion

                    Me.Close()

                    objPonderacion.ShowDialog()
                End If
            ElseIf cambios_encontrados = False Then

                ' Reached when a weighting case exists but the validation reported no match.
                mensaje = "La PONDERACIÓN registrada no corresponde con los examenes capturados." & vbCrLf & vbCrLf & _
                        "A continuación deberá modificarla." & vbCrLf & vbCrLf

                If MessageBox.Show(mensaje & "¿ Esta seguro(a) ?", "PREGUNTA", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    Dim objPonderacion = New Captura_Ponderacion(My.Settings.conexion, clave_ciclo_escolar, _
                        periodo, clave_materia, clave_grupo, rpe_profesor, captura_calificacion, 1, _
                        lab_materia.Text, lab_profesor.Text, lab_horario.Text, _
                        nivel_materia, parcialesxmateria, ordinario, carrera, plan, facultad, _
                        clave_grado, True)
                    Visible = False

                    salirr = SALIDA.salir_Captura_Ponderacion

                    Me.Close()

                    objPonderacion.ShowDialog()
                End If
            End If
        Else
            ' FCorregir receives the weighting case so the dialog can decide which choices to
            ' offer.
            Dim Frm_Corregir As New FCorregir(obj_caso_ponderacion) 'Indica que caso de ponderacion para saber que combos llenar
            ' These are filled ByRef by the two helpers below. Crear_Lista_Correcciones sets the
            ' column indexes and Preparar_Datos_Corregir_DataGRidView sets the focus row.
            Dim indice_foco As Short = 0
            Dim columna_PP As Short = 0
            Dim columna_EO As Short = 0
            Dim columna_OP As Short = 0
            Dim columna_EE As Short = 0
            Dim columna_EP As Short = 0
            Dim columna_ET As Short = 0

            ' The dialog returns the exam type to correct. Inicio_Sin_Caso means no choice was
            ' made.
            clave_tipo_examen_modificar = Frm_Corregir.Mostrar_Dlg_FCorregir()

            If Not clave_tipo_examen_modificar = TIPOSEXAMEN_MEDICINA.Inicio_Sin_Caso_TiposExamen_Medicina Then

                ' Resets the save counter and shows the saving label. The label is refreshed at
                ' once so it paints before the work below runs on the UI thread.
                contador_guardado = 0
                lab_guardando.Visible = True
                lab_guardando.Refresh()
                ' Marks the program as correcting grades. The state falls back to Sin_caso only
                ' when the dialog returns no choice.
                obj_estado_programa = ESTADO_PROGRAMA.Correccion_Calificaciones

                'Recorrido de valores de la tabla mientras se realiza la ultima captura de los datos
                For Each objeto As DataGridViewRow In Me.dgv_datos.Rows
                    ' The uncommitted new row is skipped because its cells hold no student.
                    If Not objeto.IsNewRow Then
                        ' Records each student's partial average, keyed by clave_unica, before the
                        ' grid preparation below can blank or recalculate it. The list is appended
                        ' to here, not cleared.
                        Me.listaValoresPromedioParcialAntes.Add(New PromedioParcialAntesModificar(objeto.Cells("clave_unica").Value.ToString, objeto.Cells("promedio_parcial").Value.ToString))
                    End If

                Next

                ' Builds six parallel lists of the current exam-column values and fills the column
                ' indexes ByRef. The preparation call below needs those indexes, so this call must
                ' come first.
                lista_correcciones = Crear_Lista_Correcciones(lista_correcciones, dgv_datos, _
                        parcialesxmateria, clave_tipo_examen_modificar, columna_examen_modificar, _
                        columna_PP, columna_EO, columna_OP, columna_EE, columna_EP, columna_ET)

                ' Blanks dependent columns, unlocks what may be edited and sets indice_foco. It
                ' may also reload ds_datos, and it closes the form if no data comes back.
                dgv_datos = Preparar_Datos_Corregir_DataGRidView(dgv_datos, columna_examen_modificar, _
                    clave_tipo_examen_modificar, columna_PP, columna_EO, columna_OP, columna_EE, _
                    columna_EP, columna_ET, indice_foco, parcialesxmateria, OBJ_COMUNES_CALIF, _
                    lPonderaciones_Grupos_Anteriores, DS_CalificacionesAlumnos)

                ' The chosen column and exam type are kept in form fields for the grid's editing
                ' events.
                col_modificando = columna_examen_modificar
                obj_tipo_examen = clave_tipo_examen_modificar

                b_corregir.Visible = False
                b_corregir.Refresh()

                ' Calls the act-number display helper for the label, checkbox and text box with
                ' False.
                Call Mostrar_NoActa(Me.lab_no_acta, Me.chb_no_acta, Me.tb_no_acta, False)

                lab_guardando.Visible = False
                lab_guardando.Refresh()
                ' Index of the partial-average column. The recalculation and the per-cell
                ' unlocking below run only when this is the column being corrected.
                Dim indice_promedio As Integer = dgv_datos.Columns("promedio_parcial").Index
                If col_modificando = indice_promedio Then
                    Dim mensaje_calificaciones_incompletas As String = ""
                    obj_caso_ponderacion = CASOS_PONDERACION.Calculo_Prom_Parcial
                    If obj_caso_ponderacion = CASOS_PONDERACION.Calculo_Prom_Parcial Then
                        obj_caso_ponderacion = CASOS_PONDERACION.Calculo_Prom_Parcial
                        obj_tipo_examen = TIPOSEXAMEN_MEDICINA.Promedio_Parcial
                        ' Recalculates the partial average for the medicine case. It uses the
                        ' reloaded tables, the weightings of previous groups and the per-partial
                        ' weightings queried inline. A non-empty returned text describes
                        ' incomplete grades and is shown below.
                        mensaje_calificaciones_incompletas = Calcular_Promedio_Parcial_o_Parcial_Ordinario_MEDICINA(ds_datos.Tables(1), ds_datos.Tables(0), parcialesxmateria, ordinario, facultad, obj_tipo_examen, False, False, True, col_modificando, True, lPonderaciones_Grupos_Anteriores, DS_CalificacionesAlumnos, dgv_datos, OBJ_COMUNES_CALIF.Consulta_PonderacionesxParcial_BD(clave_ciclo_escolar, periodo, clave_grupo, clave_materia, rpe_profesor, "", clave_materia, My.Settings.conexion))

                        Dim resultadoMateriaLaboratorio As ResultadoLaboratorio

                        ' The extra pass runs only for faculty "092", and within it only when the
                        ' subject check returns "materia".
                        If facultad = "092" Then

                            resultadoMateriaLaboratorio = VerificarMateriaYLaboratorio(clave_materia, carrera, plan)

                            If resultadoMateriaLaboratorio.Resultado = "materia" Then

                                ' First pass: each entry of the initial grade list is matched to
                                ' its row by trimmed clave_unica. The entry becomes "SD" when the
                                ' trimmed text in cell 21 is "NA" or empty; any other value leaves
                                ' it unchanged.
                                If Me.lista_calificaciones_inicial IsNot Nothing Then

                                    For i As Integer = 0 To Me.lista_calificaciones_inicial.Count - 1

                                        Dim obj As Compartida.CALXALUMNO = Me.lista_calificaciones_inicial.Item(i)
                                        Dim clave_unica As String = obj.clave_unica

                                        For j As Short = 0 To dgv_datos.RowCount - 1

                                            ' DBNull keys are skipped before ToString, so rows
                                            ' without a student never match.
                                            If Not dgv_datos.Rows(j).Cells("clave_unica").Value Is DBNull.Value Then
                                                If dgv_datos.Rows(j).Cells("clave_unica").Value.ToString.Trim = clave_unica Then

                                                    Dim tipoBajaAlumno As String = dgv_datos.Rows(j).Cells(21).Value.ToString().Trim
                                                    If tipoBajaAlumno = "NA" Then

                                                        Me.lista_calificaciones_inicial.Item(i).calificacion = "SD"

                                                    ElseIf tipoBajaAlumno = "" Then
                                                        Me.lista_calificaciones_inicial.Item(i).calificacion = "SD"
                                                    End If

                                                End If
                                            End If

                                        Next
                                    Next

                                    ' Second pass writes every entry of the initial list back into
                                    ' its row, not only the ones just marked, so the stored value
                                    ' replaces the recalculated average for those students. For
                                    ' example, a row whose cell 21 reads "NA" ends with "SD" in
                                    ' promedio_parcial.
                                    For i As Integer = 0 To Me.lista_calificaciones_inicial.Count - 1

                                        Dim obj As Compartida.CALXALUMNO = Me.lista_calificaciones_inicial.Item(i)
                                        Dim clave_unica As String = obj.clave_unica

                                        For j As Short = 0 To dgv_datos.RowCount - 1

                                            If Not dgv_datos.Rows(j).Cells("clave_unica").Value Is DBNull.Value Then

                                                If dgv_datos.Rows(j).Cells("clave_unica").Value.ToString.Trim = clave_unica Then

                                                    dgv_datos.Rows(j).Cells("promedio_parcial").Value = obj.calificacion
                                                    ' The administrative column receives the type that
                                                    ' the shared helper returns for the value just
                                                    ' written.
                                                    dgv_datos.Rows(j).Cells("reg_adm_promedio_parcial").Value = OBJ_COMUNES_CALIF.Regresa_TipoSDxCalificacion(obj.calificacion, Nothing)

                                                End If
                                            End If

                                        Next
                                    Next

                                End If

                            End If

                        End If

                        If Not mensaje_calificaciones_incompletas = "" Then
                            ' An incomplete-grades text is shown as information, and the
                            ' correction setup still continues.
                            MessageBox.Show(mensaje_calificaciones_incompletas, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If

                    End If
                End If

                ' Selects the focus cell in the edited column. indice_foco is 0 for the partial
                ' average, the first open row for the ordinary exam, and stays 0 when no branch
                ' sets it.
                dgv_datos.Rows(indice_foco).Cells(col_modificando).Selected = True

                ' For the partial average, every cell of the column is first locked one by one.
                For Each renglon_desde_columna_modificar As DataGridViewRow In dgv_datos.Rows
                    If col_modificando = indice_promedio Then
                        renglon_desde_columna_modificar.Cells(col_modificando).ReadOnly = True
                    End If
                Next

                ' Opening the column makes its cells editable for the other exam types.
                dgv_datos.Columns(col_modificando).ReadOnly = False
                ' Cells locked one by one stay locked in an unlocked column: the recalculated partial
                ' average opens cell by cell.
                If col_modificando = indice_promedio Then
                    For Each renglon As DataGridViewRow In dgv_datos.Rows
                        renglon.Cells(col_modificando).ReadOnly = False
                    Next
                End If
                ' Focus returns to the grid so the user can start typing in the selected cell.
                dgv_datos.Focus()
            Else
                ' No exam type was chosen, so the program state returns to no case and the grid is
                ' left untouched.
                obj_estado_programa = ESTADO_PROGRAMA.Sin_caso
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns a new list of six lists in fixed order: partial average, ordinary exam, published
    ''' ordinary, then the EE, EP and ET columns. Each inner list holds one CORRECIONES per grid row
    ''' with the student key and the column value. For the first three lists it also holds the next
    ''' column's value, and DBNull becomes "" in both.
    ''' </summary>
    Private Function Crear_Lista_Correcciones(ByVal lista_correciones As ArrayList, _
                  ByVal dgv_datos As DataGridView, _
                  ByVal parcialesxmateria As Short, _
                  ByVal clave_tipo_examen_modificar As Short, _
                  ByRef columna_examen_modificar As Short, _
                  ByRef columna_PP As Short, _
                  ByRef columna_EO As Short, _
                  ByRef columna_OP As Short, _
                  ByRef columna_EE As Short, _
                  ByRef columna_EP As Short, _
                  ByRef columna_ET As Short) As ArrayList

        Dim lista_correcciones_primer_p As New ArrayList
        Dim lista_correcciones_examen_ordinario As New ArrayList
        Dim lista_correcciones_ordinario_publicado As New ArrayList
        Dim lista_correcciones_primer_parcial As New ArrayList
        Dim lista_correcciones_segundo_parcial As New ArrayList
        Dim lista_correcciones_tercer_parcial As New ArrayList

        ' The list passed in is replaced. With 3 partials the formulas give PP=9, EO=11, OP=13,
        ' EE=15, EP=16 and ET=17. PP, EO and OP each own the column after them, which is why they
        ' sit two apart.
        lista_correciones = New ArrayList

        'columnas para primer parcial, examen ordinario y ordinario publicado
        columna_PP = parcialesxmateria * 2 + 3
        columna_EO = parcialesxmateria * 2 + 3 + 2
        columna_OP = parcialesxmateria * 2 + 3 + 2 + 2
        'columnas para examen extraordinario, examen prong_parc y examen tercer_parcial
        columna_EE = parcialesxmateria * 2 + 3 + 2 + 2 + 2
        columna_EP = parcialesxmateria * 2 + 3 + 2 + 2 + 2 + 1
        columna_ET = parcialesxmateria * 2 + 3 + 2 + 2 + 2 + 1 + 1

        ' The chosen column becomes PP, EO or OP for those three types and -1 for no choice. For
        ' any other type the ByRef value is left as the caller passed it.
        If clave_tipo_examen_modificar = TIPOSEXAMEN_MEDICINA.Inicio_Sin_Caso_TiposExamen_Medicina Then

            columna_examen_modificar = -1

        ElseIf clave_tipo_examen_modificar = TIPOSEXAMEN_MEDICINA.Promedio_Parcial Then

            columna_examen_modificar = parcialesxmateria * 2 + 3

        ElseIf clave_tipo_examen_modificar = TIPOSEXAMEN_MEDICINA.Examen_Ordinario Then

            columna_examen_modificar = parcialesxmateria * 2 + 3 + 2

        ElseIf clave_tipo_examen_modificar = TIPOSEXAMEN_MEDICINA.Examen_Ordinario_Publicado Then

            columna_examen_modificar = parcialesxmateria * 2 + 3 + 2 + 2

        End If

        ' The loop runs from 0 to Rows.Count - 1, so every grid row gets an entry, including the
        ' new-row placeholder when the grid shows one.
        Dim registros As Integer = dgv_datos.Rows.Count - 1
        Dim idx As Short, objeto_correccion As CORRECIONES
        For idx = 0 To registros

            objeto_correccion = New CORRECIONES(dgv_datos.Rows(idx).Cells("clave_unica").Value, IIf(Not dgv_datos.Rows(idx).Cells(columna_PP).Value Is DBNull.Value, dgv_datos.Rows(idx).Cells(columna_PP).Value, ""), IIf(Not dgv_datos.Rows(idx).Cells(columna_PP + 1).Value Is DBNull.Value, dgv_datos.Rows(idx).Cells(columna_PP + 1).Value, ""))
            lista_correcciones_primer_p.Add(objeto_correccion)

            objeto_correccion = New CORRECIONES(dgv_datos.Rows(idx).Cells("clave_unica").Value, IIf(Not dgv_datos.Rows(idx).Cells(columna_EO).Value Is DBNull.Value, dgv_datos.Rows(idx).Cells(columna_EO).Value, ""), (IIf(Not dgv_datos.Rows(idx).Cells(columna_EO + 1).Value Is DBNull.Value, dgv_datos.Rows(idx).Cells(columna_EO + 1).Value, "")))
            lista_correcciones_examen_ordinario.Add(objeto_correccion)

            objeto_correccion = New CORRECIONES(dgv_datos.Rows(idx).Cells("clave_unica").Value, IIf(Not dgv_datos.Rows(idx).Cells(columna_OP).Value Is DBNull.Value, dgv_datos.Rows(idx).Cells(columna_OP).Value, ""), (IIf(Not dgv_datos.Rows(idx).Cells(columna_OP + 1).Value Is DBNull.Value, dgv_datos.Rows(idx).Cells(columna_OP + 1).Value, "")))
            lista_correcciones_ordinario_publicado.Add(objeto_correccion)

            objeto_correccion = New CORRECIONES(dgv_datos.Rows(idx).Cells("clave_unica").Value, IIf(Not dgv_datos.Rows(idx).Cells(columna_EE).Value Is DBNull.Value, dgv_datos.Rows(idx).Cells(columna_EE).Value, ""), "")
            lista_correcciones_primer_parcial.Add(objeto_correccion)

            objeto_correccion = New CORRECIONES(dgv_datos.Rows(idx).Cells("clave_unica").Value, IIf(Not dgv_datos.Rows(idx).Cells(columna_EP).Value Is DBNull.Value, dgv_datos.Rows(idx).Cells(columna_EP).Value, ""), "")
            lista_correcciones_segundo_parcial.Add(objeto_correccion)

            objeto_correccion = New CORRECIONES(dgv_datos.Rows(idx).Cells("clave_unica").Value, IIf(Not dgv_datos.Rows(idx).Cells(columna_ET).Value Is DBNull.Value, dgv_datos.Rows(idx).Cells(columna_ET).Value, ""), "")
            lista_correcciones_tercer_parcial.Add(objeto_correccion)

        Next

        ' The order of these six Adds is the index by which callers reach each list.
        lista_correciones.Add(lista_correcciones_primer_p)
        lista_correciones.Add(lista_correcciones_examen_ordinario)
        lista_correciones.Add(lista_correcciones_ordinario_publicado)
        lista_correciones.Add(lista_correcciones_primer_parcial)
        lista_correciones.Add(lista_correcciones_segundo_parcial)
        lista_correciones.Add(lista_correcciones_tercer_parcial)

        Return lista_correciones

    End Function

    ''' <summary>
    ''' Upserts a backup grade. With a Nothing or empty list, a new list holding only obj is
    ''' returned. Otherwise an entry with the same trimmed clave_unica and exam type takes obj's
    ''' grade, and with no match obj is appended. Callers must keep the returned list, since a new
    ''' one may be created.
    ''' </summary>
    Private Function Inserta_lCalificacionesRespaldo(ByVal lCalificacionesRespaldo As ArrayList, ByVal obj As Compartida.RESPALDO_CALIFICACIONES) As ArrayList
        If lCalificacionesRespaldo Is Nothing OrElse lCalificacionesRespaldo.Count = 0 Then
            lCalificacionesRespaldo = New ArrayList
            lCalificacionesRespaldo.Add(obj)
            Return lCalificacionesRespaldo
        End If

        Dim actualizar As Compartida.RESPALDO_CALIFICACIONES
        Dim existe As Boolean = False

        For idx As Short = 0 To lCalificacionesRespaldo.Count - 1
            actualizar = lCalificacionesRespaldo.Item(idx)
            ' Only the first match is updated because the loop exits there. Later duplicates are
            ' left as they are.
            If obj.clave_unica.Trim = actualizar.clave_unica.Trim AndAlso obj.clave_tipo_examen = actualizar.clave_tipo_examen Then
                actualizar.calificacion = obj.calificacion
                ' Removing and reinserting at idx keeps the updated entry at its original
                ' position.
                lCalificacionesRespaldo.RemoveAt(idx)
                lCalificacionesRespaldo.Insert(idx, actualizar)
                existe = True
                Exit For
            End If
        Next

        If existe = False Then
            lCalificacionesRespaldo.Add(obj)
        End If

        Return lCalificacionesRespaldo
    End Function


    ''' <summary>
    ''' Shapes the grid for the chosen exam type, returns the same grid and writes indice_foco
    ''' ByRef. Only Promedio_Parcial and Examen_Ordinario are handled; other types return the grid
    ''' unchanged with indice_foco untouched.
    ''' </summary>
    Private Function Preparar_Datos_Corregir_DataGRidView(ByVal dgv_datos As DataGridView, _
                                                          ByVal columna_examen_modificar As Short, _
                                                          ByVal clave_tipo_examen_modificar As Short, _
                                                          ByVal columna_PP As Short, _
                                                          ByVal columna_EO As Short, _
                                                          ByVal columna_OP As Short, _
                                                          ByVal columna_EE As Short, _
                                                          ByVal columna_EP As Short, _
                                                          ByVal columna_ET As Short, _
                                                          ByRef indice_foco As Short, _
                                                          ByVal parcialesxmateria As Short, _
                                                          ByVal OBJ_COMUNES_CALIF As ComunesCalif.Comunes, _
                                                          ByRef lPonderaciones_Grupos_Anteriores As ArrayList, _
                                                          ByRef DS_CalificacionesAlumnos As DataSet) As DataGridView

        If clave_tipo_examen_modificar = TIPOSEXAMEN_MEDICINA.Promedio_Parcial Then

            ' In the Calculo_Prom_Parcial case the partial average is recalculated rather than
            ' typed. Every later exam column is blanked and locked, and the PP columns end
            ' read-only.
            If obj_caso_ponderacion = CASOS_PONDERACION.Calculo_Prom_Parcial Then

                ' Each cell is unlocked, blanked and relocked, so all seven cleared cells per row
                ' end read-only whatever state they had before.
                For idx As Short = 0 To dgv_datos.Rows.Count - 1
                    dgv_datos.Rows(idx).Cells(columna_OP).ReadOnly = False
                    dgv_datos.Rows(idx).Cells(columna_OP).Value = ""
                    dgv_datos.Rows(idx).Cells(columna_OP).ReadOnly = True

                    dgv_datos.Rows(idx).Cells(columna_OP + 1).ReadOnly = False
                    dgv_datos.Rows(idx).Cells(columna_OP + 1).Value = ""
                    dgv_datos.Rows(idx).Cells(columna_OP + 1).ReadOnly = True

                    dgv_datos.Rows(idx).Cells(columna_EO).ReadOnly = False
                    dgv_datos.Rows(idx).Cells(columna_EO).Value = ""
                    dgv_datos.Rows(idx).Cells(columna_EO).ReadOnly = True

                    dgv_datos.Rows(idx).Cells(columna_EO + 1).ReadOnly = False
                    dgv_datos.Rows(idx).Cells(columna_EO + 1).Value = ""
                    dgv_datos.Rows(idx).Cells(columna_EO + 1).ReadOnly = True

                    dgv_datos.Rows(idx).Cells(columna_EE).ReadOnly = False
                    dgv_datos.Rows(idx).Cells(columna_EE).Value = ""
                    dgv_datos.Rows(idx).Cells(columna_EE).ReadOnly = True

                    dgv_datos.Rows(idx).Cells(columna_EP).ReadOnly = False
                    dgv_datos.Rows(idx).Cells(columna_EP).Value = ""
                    dgv_datos.Rows(idx).Cells(columna_EP).ReadOnly = True

                    dgv_datos.Rows(idx).Cells(columna_ET).ReadOnly = False
                    dgv_datos.Rows(idx).Cells(columna_ET).Value = ""
                    dgv_datos.Rows(idx).Cells(columna_ET).ReadOnly = True
                Next

                ' Reloads the captures with the same arguments the click handler used, because the
                ' recalculation below reads these tables.
                ds_datos = OBJ_COMUNES_CALIF.Consulta_Capturas_BD(clave_ciclo_escolar, _
                    periodo, clave_grupo, clave_materia, "", IIf(ordinario = True, 1, 0), _
                    My.Settings.conexion)

                ' Without a dataset the user is told, and the form closes with the weighting exit
                ' reason.
                If ds_datos IsNot Nothing AndAlso ds_datos.Tables.Count > 0 Then
                    col_modificando = Me.columna_examen_modificar

                    ' The recalculation here targets columna_PP. Its returned text is shown only
                    ' when it is non-empty.
                    Dim mensaje_calificaciones_incompletas As String = Calcular_Promedio_Parcial_o_Parcial_Ordinario_MEDICINA(ds_datos.Tables(1), ds_datos.Tables(0), Me.parcialesxmateria, ordinario, facultad, clave_tipo_examen_modificar, False, False, False, columna_PP, True, lPonderaciones_Grupos_Anteriores, DS_CalificacionesAlumnos)

                    If Not mensaje_calificaciones_incompletas = "" Then
                        MessageBox.Show(mensaje_calificaciones_incompletas, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                Else
                    MessageBox.Show("Ocurrió una excepcion, no controlada." & vbCrLf & vbCrLf & _
                        "el programa será cerrado.", "ERROR", _
                        MessageBoxButtons.OK, MessageBoxIcon.Stop)
                    salirr = SALIDA.salir_Captura_Ponderacion
                    Me.Close()
                End If

                ' After recalculation both PP columns are locked at column level, so the average
                ' cannot be typed.
                dgv_datos.Columns(columna_PP).ReadOnly = True
                dgv_datos.Columns(columna_PP + 1).ReadOnly = True

                ' Only the partial-average button stays enabled; both ordinary buttons are
                ' disabled.
                b_ordinario.Enabled = False
                b_ordinario.Refresh()
                b_parc_ordinario.Enabled = False
                b_parc_ordinario.Refresh()

                b_prom_parcial.Enabled = True
                b_prom_parcial.Refresh()
                indice_foco = 0

            Else
                ' Without that case the same columns are blanked and locked, but each row's PP
                ' cell is opened so the average can be typed by hand.
                For idx As Short = 0 To dgv_datos.Rows.Count - 1
                    dgv_datos.Rows(idx).Cells(columna_OP).ReadOnly = False
                    dgv_datos.Rows(idx).Cells(columna_OP).Value = ""
                    dgv_datos.Rows(idx).Cells(columna_OP).ReadOnly = True

                    dgv_datos.Rows(idx).Cells(columna_OP + 1).ReadOnly = False
                    dgv_datos.Rows(idx).Cells(columna_OP + 1).Value = ""
                    dgv_datos.Rows(idx).Cells(columna_OP + 1).ReadOnly = True

                    dgv_datos.Rows(idx).Cells(columna_EO).ReadOnly = False
                    dgv_datos.Rows(idx).Cells(columna_EO).Value = ""
                    dgv_datos.Rows(idx).Cells(columna_EO).ReadOnly = True

                    dgv_datos.Rows(idx).Cells(columna_EO + 1).ReadOnly = False
                    dgv_datos.Rows(idx).Cells(columna_EO + 1).Value = ""
                    dgv_datos.Rows(idx).Cells(columna_EO + 1).ReadOnly = True

                    dgv_datos.Rows(idx).Cells(columna_PP).ReadOnly = False
                    dgv_datos.Rows(idx).Cells(columna_EE).ReadOnly = False
                    dgv_datos.Rows(idx).Cells(columna_EE).Value = ""
                    dgv_datos.Rows(idx).Cells(columna_EE).ReadOnly = True

                    dgv_datos.Rows(idx).Cells(columna_EP).ReadOnly = False
                    dgv_datos.Rows(idx).Cells(columna_EP).Value = ""
                    dgv_datos.Rows(idx).Cells(columna_EP).ReadOnly = True

                    dgv_datos.Rows(idx).Cells(columna_ET).ReadOnly = False
                    dgv_datos.Rows(idx).Cells(columna_ET).Value = ""
                    dgv_datos.Rows(idx).Cells(columna_ET).ReadOnly = True
                Next

                b_ordinario.Enabled = False
                b_ordinario.Refresh()
                b_parc_ordinario.Enabled = False
                b_parc_ordinario.Refresh()

                b_prom_parcial.Enabled = True
                b_prom_parcial.Refresh()
                indice_foco = 0
            End If

        ElseIf clave_tipo_examen_modificar = TIPOSEXAMEN_MEDICINA.Examen_Ordinario Then

            ' Flag ensuring that only the first opened row sets indice_foco.
            Dim band_encontrado_columna_modificando_prom_parc As Boolean = False
            For idx As Short = 0 To dgv_datos.Rows.Count - 1
                ' A row's EO cell is opened when the cell after PP is Nothing, DBNull or exactly
                ' "EO". Any other text leaves it locked, so a row holding "EO" opens and a row
                ' with a typed grade does not.
                If Not (Not dgv_datos.Rows(idx).Cells(columna_PP + 1).Value Is Nothing AndAlso Not dgv_datos.Rows(idx).Cells(columna_PP + 1).Value Is DBNull.Value AndAlso dgv_datos.Rows(idx).Cells(columna_PP + 1).Value <> "EO") Then

                    If Not band_encontrado_columna_modificando_prom_parc Then
                        indice_foco = idx
                        band_encontrado_columna_modificando_prom_parc = True
                    End If

                    dgv_datos.Rows(idx).Cells(columna_EO).ReadOnly = False
                End If

                ' In every row the published-ordinary pair is blanked and locked, whether or not
                ' the row was opened.
                dgv_datos.Rows(idx).Cells(columna_OP).ReadOnly = False
                dgv_datos.Rows(idx).Cells(columna_OP).Value = ""
                dgv_datos.Rows(idx).Cells(columna_OP).ReadOnly = True

                dgv_datos.Rows(idx).Cells(columna_OP + 1).ReadOnly = False
                dgv_datos.Rows(idx).Cells(columna_OP + 1).Value = ""
                dgv_datos.Rows(idx).Cells(columna_OP + 1).ReadOnly = True
            Next
            ' For the ordinary exam only the partial-ordinary button remains enabled.
            b_ordinario.Enabled = False
            b_ordinario.Refresh()
            b_parc_ordinario.Enabled = True
            b_parc_ordinario.Refresh()
            b_prom_parcial.Enabled = False
            b_prom_parcial.Refresh()
        End If

        Return dgv_datos
    End Function

End Class
