' Fills and edits the grade-capture grid of this form. Inserta_Renglones_DataTablexCodigo2 builds
' one grid row per participant by copying identity fields and then passing the row through a chain
' of lookup helpers. Those helpers fill absences, partial grades and kardex grades, and they share
' running partial-grade totals through ByRef arguments. Each dgv_datos event handler forwards to a
' Codigo_ routine and passes form-level state such as iniciar_validacion, obj_tipo_examen, plan
' and carrera. The shared fields col_modificando, ordinario and facultad decide which branch each
' routine takes.
Imports Comunes.Comunes
Imports ComunesCalif.Comunes

Partial Public Class FCapturaCalificaciones
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns the same DT_gridview it receives, with one new row appended. The order of the helper
    ''' calls matters: the partial-grade lookup sets suma_calificacion_parciales, contadorParciales
    ''' and parcialesDerecho, and the kardex lookup then consumes those values. The ByRef flags and
    ''' the act number and date are left as the helpers set them. chb_no_acta and tb_no_acta are
    ''' accepted but not passed to any helper here.
    ''' </summary>
    Private Function Inserta_Renglones_DataTablexCodigo2(obj_participantes As DataRow, DT_gridview As DataTable, indice As Short, DS_DatosAlumnos As DataSet, obj_tipo_examen As TIPOSEXAMEN_MEDICINA, ByRef existen_calificaciones As Boolean, ByRef no_acta_ord As String, ByRef fecha_acta_ord As String, facultad As String, num_examenes As Short, ordinario As Boolean, clave_grado As Char, ByRef chb_no_acta As CheckBox, ByRef tb_no_acta As TextBox, lclave_materia_kardex As ArrayList, OBJ_COMUNES_CALIF As ComunesCalif.Comunes, ByRef contadorParciales As Short, clavePlanEstudios As Short, claveCarrera As String) As DataTable

        ' The accumulators start at zero for each participant, so totals never carry over from the
        ' previous student.
        Dim renglon As DataRow = Nothing
        Dim suma_calificacion_parciales As Double = 0
        Dim parcialesDerecho As Short = 0


        renglon = DT_gridview.NewRow
        ' Column 0 holds a 1-based sequence number, so indice 0 is shown as "1".
        renglon(0) = CStr(indice + 1)
        renglon("clave_unica") = obj_participantes("clave_unica")
        renglon("nombre_alumno") = obj_participantes("alumno")
        renglon("cve_carrera") = obj_participantes("cve_carrera")
        renglon("cve_plan_estudios") = obj_participantes("cve_plan_estudios")
        renglon("generacion") = obj_participantes("generacion")

        ' Table 1 of DS_DatosAlumnos is the source for absences and partial grades. The helper
        ' returns the row, which replaces renglon, and may update existen_calificaciones and the
        ' three accumulators. The two empty argument slots take the helper's optional defaults.
        renglon = OBJ_COMUNES_CALIF.Busca_Faltas_Calificaciones_ParcialesxClaveUnica2(DS_DatosAlumnos.Tables(1), obj_participantes("clave_unica"), renglon, obj_tipo_examen,
                                                               existen_calificaciones, suma_calificacion_parciales, contadorParciales, parcialesDerecho, facultad, ordinario,
                                                               , , clavePlanEstudios, claveCarrera)

        ' In ordinary capture, any facultad other than "009" discards the existen_calificaciones
        ' value set by the partial lookup before the later lookups run.
        If ordinario Then
            If facultad <> "009" Then
                existen_calificaciones = False
            End If
        End If
        'Para FMN, Derecho no se mandan llamar las calificaciones parciales del ORDINARIO
        If facultad = "009" OrElse facultad = "010" Then
            ' Only codes "009" and "010" run this extra lookup, which keeps adding to the same sum
            ' and counter. It also receives the participant's clave_materia.
            renglon = Busca_Faltas_Calificaciones_ParcialesOrdinarioxClaveUnica(DS_DatosAlumnos.Tables(1), obj_participantes("clave_unica"), renglon, obj_tipo_examen,
                                                                   existen_calificaciones, suma_calificacion_parciales, facultad, num_examenes, contadorParciales, ordinario, obj_participantes("clave_materia"))
        End If

        ' The kardex lookup reads table 3 and runs last, so it sees the fully accumulated partial
        ' totals. It can also set the act number and date returned through ByRef.
        renglon = Busca_Calificaciones_KardexClaveUnica_WIN2(DS_DatosAlumnos.Tables(3), obj_participantes("clave_unica"), renglon, obj_tipo_examen,
                                                     existen_calificaciones, no_acta_ord, fecha_acta_ord, suma_calificacion_parciales, contadorParciales, facultad, num_examenes, parcialesDerecho, clave_grado,
                                                     lclave_materia_kardex, obj_participantes, OBJ_COMUNES_CALIF, clavePlanEstudios, claveCarrera)
        ' The row is added only after every lookup has filled it.
        DT_gridview.Rows.Add(renglon)
        Return DT_gridview
    End Function
    Private Sub dgv_datos_CellEndEdit(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv_datos.CellEndEdit
        ' plan and carrera reach this routine as the clavePlanEstudios and claveCarrera strings.
        Codigo_CellEndEdit2(iniciar_validacion, sender, e, modifico, obj_tipo_examen, parcialesxmateria, plan, carrera)
    End Sub
    Private Sub dgv_datos_CellFormatting(sender As Object, e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles dgv_datos.CellFormatting
        Codigo_CellFormatting(iniciar_validacion, sender, e, obj_tipo_examen)
    End Sub
    Private Sub dgv_datos_EditingControlShowing(sender As Object, e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgv_datos.EditingControlShowing
        Codigo_EditingControlShowing2(iniciar_validacion, sender, e, obj_tipo_examen, plan, carrera)
    End Sub
    Private Sub dgv_datos_CellErrorTextChanged(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv_datos.CellErrorTextChanged
        Codigo_CellErrorTextChanged(sender, e)
    End Sub
    Private Sub dgv_datos_CellValidating(sender As Object, e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles dgv_datos.CellValidating
        ' invalidar is passed ByRef, so the routine's reset of it is stored back into the form
        ' field.
        Codigo_CellValidating(iniciar_validacion, salirr, invalidar, e)
    End Sub
    Private Sub dgv_datos_CellMouseDown(sender As Object, e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgv_datos.CellMouseDown
        ' ren_modificando is updated through ByRef.
        Codigo_CellMouseDown(e, ren_modificando)
    End Sub
    ''' <summary>
    ''' Shows a notice only when the clicked cell's back color is OrangeRed or Yellow; any other
    ''' color does nothing. The ordinario branch and its Else run the same steps and differ only in
    ''' the accents and capitalisation of the texts.
    ''' </summary>
    Private Sub dgv_datos_CellClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv_datos.CellClick
        If ordinario = False Then
            If dgv_datos.CurrentCell.Style.BackColor = Color.OrangeRed Then
                Dim Dt_calificacion_alumno_bloqueado As DataSet = New DataSet
                ' Passes the value in column 1 of the current row, together with the cycle,
                ' period, subject, group and exam type, to look up the blocked grade.
                Dt_calificacion_alumno_bloqueado = BuscaCalificacionAlumnoBloqueado_BD(clave_ciclo_escolar, periodo, clave_materia, clave_grupo, Me.dgv_datos.Rows(Me.dgv_datos.CurrentRow.Index).Cells(1).Value, obj_tipo_examen, ordinario)
                ' Extra detail is read only when exactly two tables come back. It then takes the
                ' key, grade and modification date from the first row of the second table.
                If Dt_calificacion_alumno_bloqueado.Tables.Count = 2 Then
                    Dim alerta_calificacion As String = "El alumno " & Dt_calificacion_alumno_bloqueado.Tables(1).Rows(0).Item("clave_unica") & " Tiene Calificacion : " & Dt_calificacion_alumno_bloqueado.Tables(1).Rows(0).Item("calificacion") & ", Se Guardo " & Dt_calificacion_alumno_bloqueado.Tables(1).Rows(0).Item("fecha_modificacion")
                    MessageBox.Show("Artículo 14. Para tener derecho a calificación o a presentar cualquier tipo de evaluación con excepción de lo señalado en las fracciones VI y VII del Artículo 12, las alumnas y alumnos deberán cumplir con los siguientes requisitos generales:" + vbCrLf + vbCrLf + "INCISO V: Estar al corriente en las obligaciones  administrativas que le impongan las disposiciones generales y normativa universitaria." + vbCrLf + vbCrLf + alerta_calificacion, "Reglamento de evaluación al aprendizaje JALVIVIO", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Else
                    MessageBox.Show("Artículo 14. Para tener derecho a calificación o a presentar cualquier tipo de evaluación con excepción de lo señalado en las fracciones VI y VII del Artículo 12, las alumnas y alumnos deberán cumplir con los siguientes requisitos generales:" + vbCrLf + vbCrLf + "INCISO V: Estar al corriente en las obligaciones  administrativas que le impongan las disposiciones generales y normativa universitaria.", "Reglamento de evaluación al aprendizaje JALVIVIO", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            ElseIf dgv_datos.CurrentCell.Style.BackColor = Color.Yellow Then
                ' A Yellow cell means that saving the grade is now possible.
                MessageBox.Show("Ya es posible Guardar su Calificación", "Alumnos con Prorroga de Pago", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Else
            If dgv_datos.CurrentCell.Style.BackColor = Color.OrangeRed Then
                Dim Dt_calificacion_alumno_bloqueado As DataSet = New DataSet
                Dt_calificacion_alumno_bloqueado = BuscaCalificacionAlumnoBloqueado_BD(clave_ciclo_escolar, periodo, clave_materia, clave_grupo, Me.dgv_datos.Rows(Me.dgv_datos.CurrentRow.Index).Cells(1).Value, obj_tipo_examen, ordinario)
                If Dt_calificacion_alumno_bloqueado.Tables.Count = 2 Then
                    Dim alerta_calificacion As String = "El Alumno " & Dt_calificacion_alumno_bloqueado.Tables(1).Rows(0).Item("clave_unica") & " Tiene Calificación : " & Dt_calificacion_alumno_bloqueado.Tables(1).Rows(0).Item("calificacion") & ", Se Guardo " & Dt_calificacion_alumno_bloqueado.Tables(1).Rows(0).Item("fecha_modificacion")
                    MessageBox.Show("Artículo 14. Para tener derecho a calificación o a presentar cualquier tipo de evaluación con excepción de lo señalado en las fracciones VI y VII del Artículo 12, las alumnas y alumnos deberán cumplir con los siguientes requisitos generales:" + vbCrLf + vbCrLf + "INCISO V: Estar al corriente en las obligaciones  administrativas que le impongan las disposiciones generales y normativa universitaria." + vbCrLf + vbCrLf + alerta_calificacion, "Reglamento de evaluación al aprendizaje JALVIVIO", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Else
                    MessageBox.Show("Artículo 14. Para tener derecho a calificación o a presentar cualquier tipo de evaluación con excepción de lo señalado en las fracciones VI y VII del Artículo 12, las alumnas y alumnos deberán cumplir con los siguientes requisitos generales:" + vbCrLf + vbCrLf + "INCISO V: Estar al corriente en las obligaciones  administrativas que le impongan las disposiciones generales y normativa universitaria.", "Reglamento de evaluación al aprendizaje JALVIVIO", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            ElseIf dgv_datos.CurrentCell.Style.BackColor = Color.Yellow Then
                MessageBox.Show("Ya es posible Guardar su Calificación", "Alumnos con Prórroga de Pago", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End If
    End Sub
    ''' <summary>
    ''' A RowIndex of -1 is the column header row, so header clicks leave ren_modificando at the
    ''' last data row.
    ''' </summary>
    Private Sub Codigo_CellMouseDown(ByVal e As DataGridViewCellMouseEventArgs, ByRef ren_modificando As Short)
        If e.RowIndex > -1 Then
            ren_modificando = e.RowIndex
        End If
    End Sub
    ''' <summary>
    ''' Cancels validation one time only. When validation is on, exit mode is SALIDA.NO and
    ''' invalidar is set, e.Cancel keeps focus in the cell and invalidar is cleared. The next
    ''' validation of that cell then passes unless invalidar is set again.
    ''' </summary>
    Private Sub Codigo_CellValidating(ByVal iniciar_validacion As Boolean, ByVal salirr As SALIDA, ByRef invalidar As Boolean, ByRef e As System.Windows.Forms.DataGridViewCellValidatingEventArgs)
        If iniciar_validacion = True Then
            If salirr = SALIDA.NO AndAlso invalidar = True Then
                e.Cancel = True
                invalidar = False
            End If
        End If
    End Sub
    Private Sub Codigo_CellErrorTextChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
    End Sub
    ''' <summary>
    ''' Styles the text editor according to whether Es_Faltas reports col_modificando as an absences
    ''' column. Grade columns are editable in bold 11-point blue on beige, unless they hold a locked
    ''' "SD". Absence columns are shown in red on beige.
    ''' </summary>
    Private Sub Codigo_EditingControlShowing2(ByVal iniciar_validacion As Boolean, ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs, ByVal obj_tipo_examen As TIPOSEXAMEN_MEDICINA, ByVal clavePlanEstudios As Short, ByVal claveCarrera As String)
        Dim control_editable As DataGridViewTextBoxEditingControl = TryCast(e.Control, DataGridViewTextBoxEditingControl)
        Dim estiloCelda As DataGridViewCellStyle = e.CellStyle

        If OBJ_COMUNES_CALIF.Es_Faltas(col_modificando, ordinario) = False Then
            ' Reset before every edit, so the flag is True only while the cell being edited holds
            ' "SD".
            esta_escrito_sd = False
            ' Locks the editor for codes "020" and "009" in ordinary capture of Ordinario or
            ' Titulo exams when the trimmed text is "SD"; for example, " SD " trims to "SD" and is
            ' locked.
            If (facultad = "020" OrElse facultad = "009") AndAlso ordinario = True AndAlso (obj_tipo_examen = TIPOSEXAMEN_MEDICINA.Ordinario OrElse obj_tipo_examen = TIPOSEXAMEN_MEDICINA.Titulo) AndAlso control_editable.Text <> "" AndAlso control_editable.Text.Trim = "SD" Then
                control_editable.ReadOnly = True
                If control_editable.Text.Trim = "SD" Then
                    esta_escrito_sd = True
                End If
            Else
                control_editable.ReadOnly = False
                With estiloCelda
                    ' A new Font keeps the family of the current style but forces 11 points, bold.
                    .Font = New Font(estiloCelda.Font.FontFamily, 11, FontStyle.Bold)
                    .BackColor = Color.Beige
                    .ForeColor = Color.Blue
                End With
            End If
            ' Repaints the editor so the read-only or style change shows right away.
            control_editable.Refresh()
        Else
            With estiloCelda
                .Font = New Font(estiloCelda.Font.FontFamily, 11, FontStyle.Bold)
                .BackColor = Color.Beige
                .ForeColor = Color.Red
            End With
        End If
    End Sub
    ''' <summary>
    ''' Limits typing in the column being formatted: 4 characters for grades and 2 for absences, as
    ''' Es_Faltas decides for col_modificando. It does nothing until iniciar_validacion is True.
    ''' </summary>
    Private Sub Codigo_CellFormatting(ByVal iniciar_validacion As Boolean, ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs, ByVal obj_tipo_examen As TIPOSEXAMEN_MEDICINA)
        If iniciar_validacion = True Then
            Dim dgv As DataGridView = TryCast(sender, DataGridView)
            Dim cell As DataGridViewTextBoxColumn = TryCast(dgv.Columns(e.ColumnIndex), DataGridViewTextBoxColumn)

            If OBJ_COMUNES_CALIF.Es_Faltas(col_modificando, ordinario) = False Then
                cell.MaxInputLength = 4
            Else
                cell.MaxInputLength = 2
            End If
        End If
    End Sub
#Region "CELL_END_EDIT"
    ''' <summary>
    ''' Normalises a grade once editing ends and keeps the column to its right (e.ColumnIndex + 1)
    ''' in step. An invalid grade clears the cell. For codes "020" and "009" in ordinary capture, a
    ''' valid grade can write a modality into the right-hand column, and a blank cell clears both
    ''' columns.
    ''' </summary>
    Private Sub Codigo_CellEndEdit2(ByVal iniciar_validacion As Boolean, ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef modifico As Boolean, ByVal obj_tipo_examen As TIPOSEXAMEN_MEDICINA, ByVal parcialesxmateria As Short, ByVal clavePlanEstudios As String, ByVal claveCarrera As String)

        If iniciar_validacion = True Then
            Dim dgv As DataGridView = TryCast(sender, DataGridView)
            ' The helper object is created lazily so this handler works even if it was not built
            ' yet. Its cycle is set before its first use.
            If OBJ_COMUNES_CALIF Is Nothing Then
                OBJ_COMUNES_CALIF = New ComunesCalif.Comunes
                OBJ_COMUNES_CALIF.setCiclo(clave_ciclo_escolar)
            End If

            ' Rejects DBNull, Nothing and "" values; a blank edit falls through to the Else branch
            ' below.
            If dgv.Rows(e.RowIndex).Cells(e.ColumnIndex).Value IsNot DBNull.Value AndAlso dgv.Rows(e.RowIndex).Cells(e.ColumnIndex).Value IsNot Nothing AndAlso dgv.Rows(e.RowIndex).Cells(e.ColumnIndex).Value <> "" AndAlso CStr(dgv.Rows(e.RowIndex).Cells(e.ColumnIndex).Value).Length > 0 Then
                ' Absence columns are left exactly as typed; only grade columns are formatted.
                If OBJ_COMUNES_CALIF.Es_Faltas(col_modificando, ordinario) = False Then
                    'Formateador
                    Dim cal_f As String = OBJ_COMUNES_CALIF.Formatear_Calificacion_WEB(dgv.Rows(e.RowIndex).Cells(e.ColumnIndex).Value, facultad, Me.obj_tipo_examen, ordinario, True)
                    ' A formatter result of "-1" is treated as invalid input and clears the cell.
                    If cal_f <> "-1" Then
                        dgv.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = cal_f
                        If facultad = "020" OrElse facultad = "009" Then
                            ' Covers non-"SD" results for Ordinario, Titulo and Especial exams in
                            ' ordinary capture. An "SD" result goes to the Else branch.
                            If cal_f <> "SD" AndAlso ordinario = True AndAlso (obj_tipo_examen = TIPOSEXAMEN_MEDICINA.Ordinario OrElse obj_tipo_examen = TIPOSEXAMEN_MEDICINA.Titulo OrElse obj_tipo_examen = TIPOSEXAMEN_MEDICINA.Especial) Then
                                ' For code "009", an "NP" on a Titulo exam always writes "ET" into
                                ' the right-hand column.
                                If facultad = "009" AndAlso (cal_f.Trim = "NP" AndAlso obj_tipo_examen = TIPOSEXAMEN_MEDICINA.Titulo) Then
                                    dgv.Rows(e.RowIndex).Cells(e.ColumnIndex + 1).Value = "ET"
                                ElseIf facultad <> "009" Then
                                    Dim suma_calificacion_parciales As Double = 0
                                    Dim contadorParciales As Short = 0
                                    Dim parcialesDerecho As Short = 0
                                    ' Recomputes the student's partial totals from ds_datos table
                                    ' 1, using column 1 as the key. The accumulators are fresh and
                                    ' zeroed for this call.
                                    OBJ_COMUNES_CALIF.Busca_DatosParciales_DERECHOxClaveUnica(ds_datos.Tables(1), dgv.Rows(e.RowIndex).Cells(1).Value, suma_calificacion_parciales, contadorParciales, parcialesDerecho)
                                    ' The flag is True only when every partial is counted and
                                    ' parcialesDerecho is above zero. For example,
                                    ' parcialesxmateria 3, contadorParciales 3 and
                                    ' parcialesDerecho 2 give True, while contadorParciales 2
                                    ' gives False. CShort throws if clavePlanEstudios is not
                                    ' numeric or falls outside the Short range.
                                    dgv.Rows(e.RowIndex).Cells(e.ColumnIndex + 1).Value = OBJ_COMUNES_CALIF.Regresa_Modalidad_SD_DERECHO(cal_f, CBool(IIf(contadorParciales = parcialesxmateria AndAlso parcialesDerecho > 0, True, False)), CShort(clavePlanEstudios), parcialesDerecho, cal_f)
                                ElseIf facultad = "009" AndAlso obj_tipo_examen <> TIPOSEXAMEN_MEDICINA.Ordinario AndAlso ordinario = True Then
                                    dgv.Rows(e.RowIndex).Cells(e.ColumnIndex + 1).Value = OBJ_COMUNES_CALIF.Regresa_TipoSDxCalificacion(cal_f, Nothing)
                                End If
                            Else
                                ' Code "020" does not accept "SD" typed into an Ordinario grade in
                                ' ordinary capture, so the cell is emptied.
                                If facultad = "020" AndAlso cal_f = "SD" AndAlso ordinario = True AndAlso obj_tipo_examen = TIPOSEXAMEN_MEDICINA.Ordinario Then
                                    dgv.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = ""
                                End If
                            End If
                        End If
                    Else
                        dgv.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = ""
                        ' The right-hand column is cleared under the same conditions in which it
                        ' would have been filled, so it never keeps a stale modality.
                        If (facultad = "020" OrElse facultad = "009") AndAlso (obj_tipo_examen = TIPOSEXAMEN_MEDICINA.Ordinario OrElse obj_tipo_examen = TIPOSEXAMEN_MEDICINA.Titulo OrElse obj_tipo_examen = TIPOSEXAMEN_MEDICINA.Especial) AndAlso ordinario = True Then
                            dgv.Rows(e.RowIndex).Cells(e.ColumnIndex + 1).Value = ""
                        End If
                    End If

                    ' Pushes the changed cell value back into the active editor.
                    dgv.RefreshEdit()
                End If
            Else
                ' Blank input clears both the grade and its right-hand column together, so the
                ' pair never disagrees.
                If (facultad = "020" OrElse facultad = "009") AndAlso (obj_tipo_examen = TIPOSEXAMEN_MEDICINA.Ordinario OrElse obj_tipo_examen = TIPOSEXAMEN_MEDICINA.Titulo OrElse obj_tipo_examen = TIPOSEXAMEN_MEDICINA.Especial) AndAlso ordinario = True Then
                    dgv.Rows(e.RowIndex).Cells(e.ColumnIndex + 1).Value = ""
                    dgv.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = ""
                    dgv.Refresh()
                End If
            End If
        End If
    End Sub
#End Region
End Class
