' Handles the grade-capture grid on the lab form: click, mouse-down, validating, editing-control,
' formatting and end-edit handling for dgv_datos, plus a per-cell grade validator. Cell colours
' set elsewhere drive the click messages: OrangeRed marks a blocked student and Yellow a student
' with a payment extension. The helper routines share form state (col_modificando,
' ren_modificando, esta_escrito_sd, ordinario, facultad, OBJ_COMUNES_CALIF) and the Es_Faltas
' check, which splits absence columns from grade columns. ValidarCalificacion raises the ByRef
' invalidar flag on a rejected value, and Codigo_CellValidating consumes it once to cancel the
' cell change. For faculty codes "020" and "009", Codigo_CellEndEdit2 also fills or clears the
' column to the right of the edited grade.
Imports System.Drawing
Imports ComunesCalif.Comunes
Partial Public Class FCapturaCalificaciones_Laboratorio
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The ordinary and extraordinary branches below run the same logic and differ only in the
    ''' wording and accents of their messages. Only the current cell's back colour picks the
    ''' message, so a cell with any other colour shows nothing.
    ''' </summary>
    Private Sub dgv_datos_CellClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv_datos.CellClick

        If ordinario = False Then 'Si es extraordinario
            ' For a blocked student the database is asked about the grade already on record.
            ' Column 1 of the current row is passed as the student key, the same column
            ' Codigo_CellEndEdit2 uses as the unique student key.
            If dgv_datos.CurrentCell.Style.BackColor = Color.OrangeRed Then
                Dim ds_datos As New DataSet
                ds_datos = BuscaCalificacionAlumnoBloqueado_BD(clave_ciclo_escolar, periodo, clave_materia, clave_grupo, dgv_datos.Rows(dgv_datos.CurrentRow.Index).Cells(1).Value, obj_tipo_examen.ToString(), ordinario)
                ' A second table in the result is read as "a stored grade exists". Its first row
                ' supplies the key, grade and modification date that are appended to the
                ' regulation text, so that table must hold at least one row when it is returned.
                If ds_datos.Tables.Count = 2 Then
                    Dim mensaje As String = "El alumno " & ds_datos.Tables(1).Rows(0).Item("clave_unica") & " Tiene Calificacion : " & ds_datos.Tables(1).Rows(0).Item("calificacion") & ", Se Guardo " & ds_datos.Tables(1).Rows(0).Item("fecha_modificacion")
                    MessageBox.Show("Artículo 14. Para tener derecho a calificación o a presentar cualquier tipo de evaluación con excepción de lo señalado en las fracciones VI y VII del Artículo 12, las alumnas y alumnos deberán cumplir con los siguientes requisitos generales:" & vbNewLine & vbNewLine & "INCISO V: Estar al corriente en las obligaciones  administrativas que le impongan las disposiciones generales y normativa universitaria." & vbNewLine & vbNewLine & mensaje, "Reglamento de evaluación al aprendizaje JALVIVIO", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Else
                    MessageBox.Show("Artículo 14. Para tener derecho a calificación o a presentar cualquier tipo de evaluación con excepción de lo señalado en las fracciones VI y VII del Artículo 12, las alumnas y alumnos deberán cumplir con los siguientes requisitos generales:" & vbNewLine & vbNewLine & "INCISO V: Estar al corriente en las obligaciones  administrativas que le impongan las disposiciones generales y normativa universitaria.", "Reglamento de evaluación al aprendizaje JALVIVIO", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            ElseIf dgv_datos.CurrentCell.Style.BackColor = Color.Yellow Then
                MessageBox.Show("Ya es posible Guardar su Calificación", "Alumnos con Prorroga de Pago", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Else
            ' Same lookup as the extraordinary branch above, now for ordinary exams. ordinario is
            ' passed through so the query can tell the two apart.
            If dgv_datos.CurrentCell.Style.BackColor = Color.OrangeRed Then
                Dim ds_datos As New DataSet
                ds_datos = BuscaCalificacionAlumnoBloqueado_BD(clave_ciclo_escolar, periodo, clave_materia, clave_grupo, dgv_datos.Rows(dgv_datos.CurrentRow.Index).Cells(1).Value, obj_tipo_examen.ToString(), ordinario)
                If ds_datos.Tables.Count = 2 Then
                    Dim mensaje As String = "El Alumno " & ds_datos.Tables(1).Rows(0).Item("clave_unica") & " Tiene Calificación : " & ds_datos.Tables(1).Rows(0).Item("calificacion") & ", Se Guardo " & ds_datos.Tables(1).Rows(0).Item("fecha_modificacion")
                    MessageBox.Show("Artículo 14. Para tener derecho a calificación o a presentar cualquier tipo de evaluación con excepción de lo señalado en las fracciones VI y VII del Artículo 12, las alumnas y alumnos deberán cumplir con los siguientes requisitos generales:" & vbNewLine & vbNewLine & "INCISO V: Estar al corriente en las obligaciones  administrativas que le impongan las disposiciones generales y normativa universitaria." & vbNewLine & vbNewLine & mensaje, "Reglamento de evaluación al aprendizaje JALVIVIO", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Else
                    MessageBox.Show("Artículo 14. Para tener derecho a calificación o a presentar cualquier tipo de evaluación con excepción de lo señalado en las fracciones VI y VII del Artículo 12, las alumnas y alumnos deberán cumplir con los siguientes requisitos generales:" & vbNewLine & vbNewLine & "INCISO V: Estar al corriente en las obligaciones  administrativas que le impongan las disposiciones generales y normativa universitaria.", "Reglamento de evaluación al aprendizaje JALVIVIO", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            ElseIf dgv_datos.CurrentCell.Style.BackColor = Color.Yellow Then
                MessageBox.Show("Ya es posible Guardar su Calificación", "Alumnos con Prórroga de Pago", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Records the row that was pressed so later validation knows which row to check. The row is
    ''' returned through the ByRef argument.
    ''' </summary>
    Private Sub Codigo_CellMouseDown(ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs, ByRef ren_modificando As Int16)

        '=== Para poder buscar cuando se cliquea en la fila en que section es
        If e.RowIndex > -1 Then
            ren_modificando = e.RowIndex
        End If

    End Sub

    ''' <summary>
    ''' Cancels the pending cell change once after a rejected value. ValidarCalificacion sets
    ''' invalidar to True when it rejects input, and that flag is consumed here.
    ''' </summary>
    Private Sub Codigo_CellValidating(ByVal iniciar_validacion As Boolean, ByVal salirr As ComunesCalif.Comunes.SALIDA, ByRef invalidar As Boolean, ByRef e As System.Windows.Forms.DataGridViewCellValidatingEventArgs)

        '=== Evitar que ejecute la validacion cuando esta cargando y cuando ya presiono el boton de Salir
        If iniciar_validacion = True Then
            If salirr = SALIDA.NO_SALIR Then
                If invalidar = True Then
                    e.Cancel = True
                    ' Resetting the flag makes the cancel a one-shot: the next validating event on
                    ' the cell proceeds normally unless a new rejection sets the flag again.
                    invalidar = False
                End If
            End If
        End If

    End Sub

    Private Sub Codigo_CellErrorTextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)

    End Sub

    ''' <summary>
    ''' Styles the editor and decides whether it is editable. Grade columns get a bold 11-point font
    ''' on beige with blue text, and absence columns (Es_Faltas) get the same font in red. A grade
    ''' cell that already holds SD under the listed conditions becomes read-only instead.
    ''' </summary>
    Private Sub Codigo_EditingControlShowing2(ByVal iniciar_validacion As Boolean, ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs, ByVal obj_tipo_examen As TIPOSEXAMEN_MEDICINA, ByVal clavePlanEstudios As Int16, ByVal claveCarrera As String)

        ' TryCast yields Nothing when the editor is not a text box, for example a combo or check
        ' cell.
        Dim tb As DataGridViewTextBoxEditingControl = TryCast(e.Control, DataGridViewTextBoxEditingControl)
        Dim estilo As DataGridViewCellStyle = e.CellStyle

        If OBJ_COMUNES_CALIF.Es_Faltas(col_modificando, ordinario) = False Then

            ' Cleared on every grade edit so an SD found in a previously edited cell does not
            ' carry over to this one.
            esta_escrito_sd = False

            ' Only faculty codes "020" and "009", in ordinary mode, for Ordinario or A_OPiO exams,
            ' lock a cell whose trimmed text is exactly "SD". Example: text "SD " is trimmed to
            ' "SD" and locked, while "sd" does not match and stays editable.
            If (facultad = "020" OrElse facultad = "009") _
            AndAlso ordinario _
            AndAlso (obj_tipo_examen = TIPOSEXAMEN_MEDICINA.Ordinario _
            OrElse obj_tipo_examen = TIPOSEXAMEN_MEDICINA.A_OPiO) _
            AndAlso tb.Text <> "" _
            AndAlso tb.Text.Trim = "SD" Then

                ' The read-only editor stops the user from overwriting the SD, and the flag set
                ' below lets ValidarCalificacion accept the cell without checking it again.
                tb.ReadOnly = True
                If tb.Text.Trim = "SD" Then
                    esta_escrito_sd = True
                End If
            Else

                tb.ReadOnly = False

                estilo.Font = New Font(e.CellStyle.Font.FontFamily, 11, FontStyle.Bold)
                estilo.BackColor = Color.Beige
                estilo.ForeColor = Color.Blue
            End If

            tb.Refresh()
        Else

            estilo.Font = New Font(e.CellStyle.Font.FontFamily, 11, FontStyle.Bold)
            estilo.BackColor = Color.Beige
            estilo.ForeColor = Color.Red
        End If

    End Sub

    ''' <summary>
    ''' Limits typing length while the grid is active. The limit is 4 characters for grade columns,
    ''' enough for a value such as "10.0", and 2 for absence columns.
    ''' </summary>
    Private Sub Codigo_CellFormatting(ByVal iniciar_validacion As Boolean, ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs, ByVal obj_tipo_examen As TIPOSEXAMEN_MEDICINA)

        '=== Evitar que ejecute la validacion cuando esta cargando
        If iniciar_validacion = True Then

            Dim dgv_datos As DataGridView = TryCast(sender, DataGridView)
            Dim columna As DataGridViewTextBoxColumn = TryCast(dgv_datos.Columns(e.ColumnIndex), DataGridViewTextBoxColumn)

            ' The choice uses the form's col_modificando, the column being tracked, but the limit
            ' is applied to the column of the cell being formatted. The TryCast result is used
            ' without a check, so the formatted column is expected to be a text-box column.
            If OBJ_COMUNES_CALIF.Es_Faltas(col_modificando, ordinario) = False Then
                columna.MaxInputLength = 4
            Else
                columna.MaxInputLength = 2

            End If
        End If

    End Sub

    ''' <summary>
    ''' Normalises the text of an edited grade cell once the edit ends. Absence columns are left as
    ''' typed. Grade columns go through Formatear_Calificacion_WEB, whose "-1" result means the
    ''' entry is rejected and both this cell and its derived neighbour are cleared. For faculty
    ''' codes "020" and "009" the column to the right of the edited one receives a value derived
    ''' from the formatted grade, so such a column has to exist.
    ''' </summary>
    Private Sub Codigo_CellEndEdit2(ByVal iniciar_validacion As Boolean, ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef modifico As Boolean, ByVal obj_tipo_examen As TIPOSEXAMEN_MEDICINA, ByVal parcialesxmateria As Int16, ByVal clavePlanEstudios As String, ByVal claveCarrera As String)

        If iniciar_validacion = True Then

            Dim dgv_datos As DataGridView = TryCast(sender, DataGridView)

            ' The shared helper is created on demand and given the current school cycle before any
            ' formatting or lookup relies on it.
            If OBJ_COMUNES_CALIF Is Nothing Then
                OBJ_COMUNES_CALIF = New ComunesCalif.Comunes
                OBJ_COMUNES_CALIF.setCiclo(clave_ciclo_escolar)
            End If

            ' All four checks must pass before the value is formatted. The short-circuiting
            ' AndAlso stops DBNull or Nothing from reaching the string comparisons.
            If dgv_datos.Rows(e.RowIndex).Cells(e.ColumnIndex).Value IsNot DBNull.Value _
           AndAlso dgv_datos.Rows(e.RowIndex).Cells(e.ColumnIndex).Value IsNot Nothing _
           AndAlso dgv_datos.Rows(e.RowIndex).Cells(e.ColumnIndex).Value <> "" _
           AndAlso CStr(dgv_datos.Rows(e.RowIndex).Cells(e.ColumnIndex).Value).Length > 0 Then

                If OBJ_COMUNES_CALIF.Es_Faltas(col_modificando, ordinario) = False Then

                    Dim respuesta As String = OBJ_COMUNES_CALIF.Formatear_Calificacion_WEB(CStr(dgv_datos.Rows(e.RowIndex).Cells(e.ColumnIndex).Value), facultad, Me.obj_tipo_examen, ordinario, True)

                    If respuesta <> "-1" Then

                        ' The typed text is replaced by the formatted form returned by the helper.
                        dgv_datos.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = respuesta

                        If facultad = "020" OrElse facultad = "009" Then

                            ' Only a non-SD grade in ordinary mode for Ordinario, A_OPiO or Titulo
                            ' exams produces a neighbour value. Any other case goes to the Else
                            ' branch, which may clear an SD.
                            If respuesta <> "SD" _
                            AndAlso ordinario _
                            AndAlso (obj_tipo_examen = TIPOSEXAMEN_MEDICINA.Ordinario _
                            OrElse obj_tipo_examen = TIPOSEXAMEN_MEDICINA.A_OPiO _
                            OrElse obj_tipo_examen = TIPOSEXAMEN_MEDICINA.Titulo) Then

                                ' For code "009", an NP grade on an A_OPiO exam sets the neighbour
                                ' to "ET".
                                If facultad = "009" AndAlso (respuesta.Trim() = "NP" AndAlso obj_tipo_examen = TIPOSEXAMEN_MEDICINA.A_OPiO) Then

                                    dgv_datos.Rows(e.RowIndex).Cells(e.ColumnIndex + 1).Value = "ET"
                                ElseIf facultad <> "009" Then

                                    Dim personalizada As Double = 0
                                    Dim parcialesPlanEstudios As Int16 = 0
                                    Dim parcialesCalif As Int16 = 0

                                    OBJ_COMUNES_CALIF.Busca_DatosParciales_DERECHOxClaveUnica(ds_datos.Tables(1), CStr(dgv_datos.Rows(e.RowIndex).Cells(1).Value), personalizada, parcialesPlanEstudios, parcialesCalif)

                                    ' The second argument is True only when the plan's partial
                                    ' count equals parcialesxmateria and at least one partial
                                    ' grade exists. Example: plan 3, subject 3 and graded 2 gives
                                    ' True, while plan 3 and subject 2 gives False.
                                    dgv_datos.Rows(e.RowIndex).Cells(e.ColumnIndex + 1).Value =
                                    OBJ_COMUNES_CALIF.Regresa_Modalidad_SD_DERECHO(respuesta, IIf(parcialesPlanEstudios = parcialesxmateria AndAlso parcialesCalif > 0, True, False),
                                                                                   clavePlanEstudios, parcialesCalif, respuesta)
                                ElseIf facultad = "009" _
                                AndAlso obj_tipo_examen <> TIPOSEXAMEN_MEDICINA.Ordinario _
                                AndAlso ordinario Then
                                    ' For code "009" on a non-Ordinario exam, which here means
                                    ' A_OPiO with a grade other than NP, or Titulo, the neighbour
                                    ' comes from Regresa_TipoSDxCalificacion.
                                    dgv_datos.Rows(e.RowIndex).Cells(e.ColumnIndex + 1).Value =
                                    OBJ_COMUNES_CALIF.Regresa_TipoSDxCalificacion(respuesta, Nothing)
                                End If
                            Else

                                ' For code "020", an SD on an ordinary Ordinario exam is not kept
                                ' here, so the edited cell is blanked.
                                If (facultad = "020") AndAlso (respuesta = "SD") _
                                AndAlso ordinario AndAlso obj_tipo_examen = TIPOSEXAMEN_MEDICINA.Ordinario Then

                                    dgv_datos.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = ""
                                End If
                            End If
                        End If
                    Else
                        ' A rejected entry leaves the cell empty rather than keeping invalid text.
                        dgv_datos.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = ""

                        If facultad = "020" OrElse facultad = "009" Then
                            If (obj_tipo_examen = TIPOSEXAMEN_MEDICINA.Ordinario _
                            OrElse obj_tipo_examen = TIPOSEXAMEN_MEDICINA.A_OPiO _
                            OrElse obj_tipo_examen = TIPOSEXAMEN_MEDICINA.Titulo) _
                            AndAlso ordinario Then

                                dgv_datos.Rows(e.RowIndex).Cells(e.ColumnIndex + 1).Value = ""
                            End If
                        End If
                    End If


                    ' Pushes the changed cell values back into the active editor so what is on
                    ' screen matches the stored value.
                    dgv_datos.RefreshEdit()
                End If

            Else
                ' Clearing a grade in these exam types also clears its derived neighbour, so the
                ' two columns never disagree.
                If facultad = "020" OrElse facultad = "009" Then
                    If (obj_tipo_examen = TIPOSEXAMEN_MEDICINA.Ordinario _
                    OrElse obj_tipo_examen = TIPOSEXAMEN_MEDICINA.A_OPiO _
                    OrElse obj_tipo_examen = TIPOSEXAMEN_MEDICINA.Titulo) _
                    AndAlso ordinario Then

                        dgv_datos.Rows(e.RowIndex).Cells(e.ColumnIndex + 1).Value = ""
                        dgv_datos.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = ""

                        dgv_datos.Refresh()
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Checks the cell at ren_modificando and col_modificando against one of three rule sets and
    ''' returns CORRECTO or INCORRECTO. On rejection it shows a message and usually sets invalidar.
    ''' In the SD and NP paths it can set habilitar_celda to False. An empty cell, a read-only cell,
    ''' or a value that reaches the end without a return is accepted.
    ''' </summary>
    Private Function ValidarCalificacion(ByRef dgv_datos As DataGridView, ByVal obj_tipo_validacion As ComunesCalif.Comunes.TIPO_VALIDACION, ByVal col_modificando As Int16, ByVal ren_modificando As Int16, ByRef habilitar_celda As Boolean, ByVal OBJ_COMUNES_CALIF As ComunesCalif.Comunes, ByVal facultad As String, ByVal esta_escrito_sd As Boolean, ByVal ordinario As Boolean, ByVal obj_tipo_examen As TIPOSEXAMEN_MEDICINA, ByVal bandera_es_servicio_social As Boolean, ByRef invalidar As Boolean) As RET_VAL

        Dim paraValidar As Double = 0 'Es el valor de la celda para validar

        ' The check creates a local helper only when the caller passed none. Being ByVal, the
        ' caller's reference stays unchanged.
        If OBJ_COMUNES_CALIF Is Nothing Then
            OBJ_COMUNES_CALIF = New ComunesCalif.Comunes
        End If

        If dgv_datos.Rows(ren_modificando).Cells(col_modificando).ReadOnly = True Then
            Return RET_VAL.CORRECTO
        End If

        Select Case obj_tipo_validacion
            Case TIPO_VALIDACION.ValidarCampoVacioNumerico10

                ' Committing the edit first makes Value hold what the user just typed instead of
                ' the value from before the edit.
                dgv_datos.EndEdit()

                If dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value IsNot DBNull.Value _
           AndAlso dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value IsNot Nothing _
           AndAlso dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value <> "" Then
                    'VALIDACION CAMPO VACIO
                    Try
                        '=== El campo que esta modificando si permite escribir 
                        If dgv_datos.Rows(ren_modificando).Cells(col_modificando).ReadOnly = False Then
                            '=== Calificaciones que NO son CALIF. NUMERICAS
                            If (facultad <> "020" AndAlso facultad <> "009") AndAlso (CStr(dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value).ToUpper().Trim() = "SD" OrElse CStr(dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value).ToUpper().Trim() = "NP") Then
                                ' For faculty code "092", SD is accepted except in column 11,
                                ' which is rejected. Example: "sd" in column 11 gives "NO es
                                ' permitida Calificacion SD", while "np" in column 11 falls to the
                                ' acceptance below.
                                If facultad = "092" AndAlso CStr(dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value).ToUpper().Trim() <> "NP" Then
                                    If col_modificando <> 11 Then
                                        Return RET_VAL.CORRECTO
                                    Else 'Es calificacion final
                                        MessageBox.Show("NO es permitida Calificacion SD", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                        Return RET_VAL.INCORRECTO
                                    End If
                                End If
                                Return RET_VAL.CORRECTO
                            ElseIf ((facultad = "020" OrElse facultad = "009") AndAlso (CStr(dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value).ToUpper().Trim() = "SD" OrElse CStr(dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value).ToUpper().Trim() = "NP")) Then
                                ' An SD already locked by Codigo_EditingControlShowing2 is
                                ' accepted and the cell is marked as not to be enabled.
                                If esta_escrito_sd Then
                                    habilitar_celda = False
                                    Return RET_VAL.CORRECTO
                                ElseIf (CStr(dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value).ToUpper().Trim() = "SD") Then
                                    'NO hay problema con SD y Alumnos con Parciales 
                                    If OBJ_COMUNES_CALIF.Es_Parcial(ordinario) Then
                                        habilitar_celda = False
                                        Return RET_VAL.CORRECTO
                                    ElseIf (facultad = "009" OrElse facultad = "020") _
                                  AndAlso (obj_tipo_examen = TIPOSEXAMEN_MEDICINA.A_OPiO _
                                  OrElse obj_tipo_examen = TIPOSEXAMEN_MEDICINA.Ordinario _
                                  OrElse obj_tipo_examen = TIPOSEXAMEN_MEDICINA.Titulo) Then
                                        habilitar_celda = False
                                        Return RET_VAL.CORRECTO
                                    Else
                                        paraValidar = CType(dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value, Double)
                                    End If
                                Else
                                    ' Reached for an NP entry under codes "020" and "009", which
                                    ' is accepted as is.
                                    habilitar_celda = False
                                    Return RET_VAL.CORRECTO
                                End If
                            Else
                                ' For code "009" with the social-service flag set, the marks AC
                                ' and NA are accepted without a numeric check.
                                If (facultad = "009") AndAlso bandera_es_servicio_social _
               AndAlso (CStr(dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value).ToUpper().Trim() = "AC" OrElse _
                        CStr(dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value).ToUpper().Trim() = "NA") Then
                                    Return RET_VAL.CORRECTO
                                End If

                                ' Non-numeric text makes CType throw, which lands in the Catch
                                ' below with "Calificación NO Permitida".
                                paraValidar = CType(dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value, Double)
                                'VALIDACION CAMPOS NUMERICOS
                                If OBJ_COMUNES_CALIF.Validar_Calificacion_Numerica(paraValidar) = False Then
                                    invalidar = True
                                    MessageBox.Show("Caracter NO Permitido", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Return RET_VAL.INCORRECTO
                                End If

                            End If
                        End If
                    Catch ex As Exception
                        invalidar = True
                        MessageBox.Show("Calificación NO Permitida", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return RET_VAL.INCORRECTO
                    End Try

                    ' The upper bound is checked after the Try, against the cell value compared as
                    ' a number. Example: "10.5" that passes Validar_Calificacion_Numerica is still
                    ' rejected here, while "10" is accepted.
                    If dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value > 10 Then
                        invalidar = True
                        MessageBox.Show("NO es permitida esta Calificación", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return RET_VAL.INCORRECTO
                    End If
                End If

            'VALIDACION PARA ACREDITADO Y NO ACREDITADO
            Case TIPO_VALIDACION.ValidarCampoVacioEnfermeria

                dgv_datos.EndEdit()

                If dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value IsNot DBNull.Value _
                AndAlso dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value IsNot Nothing _
                AndAlso dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value <> "" Then

                    ' Under this rule the only marks accepted are AC and NA, compared without
                    ' regard to case or surrounding spaces. Example: " ac " passes and "8" is
                    ' rejected.
                    If dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value.ToString().ToUpper.Trim() = "AC" OrElse dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value.ToString().ToUpper.Trim() = "NA" Then
                        'VALIDACION CORRECTA
                        Return RET_VAL.CORRECTO
                    Else
                        MessageBox.Show("NO es permitida esta Calificación", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        invalidar = True
                        Return RET_VAL.INCORRECTO
                    End If
                End If

            'VALIDACION PARA SOLO NUMERICOS
            Case TIPO_VALIDACION.ValidarSoloNumeros

                dgv_datos.EndEdit()

                If dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value IsNot DBNull.Value _
                AndAlso dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value IsNot Nothing _
                AndAlso dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value <> "" Then

                    'VALIDACION CAMPO VACIO
                    Try
                        ' The value must convert to Integer. Text such as "AB" throws and is
                        ' reported as "Solamente se Permiten Números".
                        paraValidar = CType(dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value, Integer)
                        'VALIDACION CAMPOS NUMERICOS
                        If OBJ_COMUNES_CALIF.Validar_Calificacion_Numerica(paraValidar) = False Then
                            invalidar = True
                            MessageBox.Show("Caracter NO Permitido", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Return RET_VAL.INCORRECTO
                        End If
                    Catch ex As Exception
                        invalidar = True
                        MessageBox.Show("Solamente se Permiten Números", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return RET_VAL.INCORRECTO
                    End Try
                End If

            ' Any validation type not handled above is rejected outright.
            Case Else
                MessageBox.Show("validacion no válida", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return RET_VAL.INCORRECTO
        End Select

        Return RET_VAL.CORRECTO
    End Function
End Class
