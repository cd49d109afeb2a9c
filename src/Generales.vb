''' <summary>Values shared by the capture screens that have no copy of their own.</summary>
Module Generales

    Public Enum RET_VAL As Integer
        NO_EJECUTA = -1
        INCORRECTO = 0
        CORRECTO = 1
        CONDICION = 2
        CORRECTO_LETRA = 3
    End Enum

    Public Enum AREAS As Integer
        OTRA = -1
        DUI = 4
        SS = 5
    End Enum

    Public Sub DefineTamañoVentana(ByVal forma As Form)
        ' The height of the screen that contains point (0,0).
        Dim alto_pantalla As Integer = Screen.GetBounds(New Point(0, 0)).Height
        If (alto_pantalla < 1024) Then
            ' Only screens shorter than 1024 pixels resize the form. Example: a screen height of
            ' 768 gives a form height of 715 and a width of 715 × 1.65 = 1179.75, stored as 1180.
            forma.Height = alto_pantalla - 53
            forma.Width = forma.Height * (1.65D)
            forma.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
        End If

    End Sub

    ''' <summary>
    ''' Matches each baseline student to grid rows by clave_unica. It paints changed rows light
    ''' green and returns True if any grade or absence differs. A Nothing or empty list returns
    ''' False. It never clears colours set by an earlier call. The Short counters assume fewer than
    ''' 32768 rows.
    ''' </summary>
    Public Function Hubo_Cambios_Calificaciones2(ByVal dgv_datos As DataGridView, ByVal lista As ArrayList, ByVal es_ordinario As Boolean, ByVal col As Short, ByVal facultad As String, ByVal clavePlanEstudios As Short, ByVal claveCarrera As String) As Boolean
        Dim resultado As Boolean = False

        If lista IsNot Nothing AndAlso lista.Count > 0 Then

            For i As Short = 0 To lista.Count - 1

                For j As Short = 0 To dgv_datos.Rows.Count - 1
                    Dim row As DataGridViewRow = dgv_datos.Rows(j)
                    'Comparamos lista.clave_unica==DGV.ClaveUnica
                    If CType(lista(i), CALXALUMNO).clave_unica = row.Cells("clave_unica").Value Then
                        If Not es_ordinario Then 'Para Parciales
                            'Comparamos las faltas
                            Try
                                ' Any difference in absences (column col + 1) or grade (column
                                ' col) marks the row as changed. If reading or converting a cell
                                ' throws, the catch also reports a change but leaves the row
                                ' uncoloured.
                                If Regresa_Calificacion_Solo(row, col + 1).Trim <> CStr(CType(lista(i), CALXALUMNO).falta).Trim OrElse Regresa_Calificacion_Solo(row, col).Trim <> CType(lista(i), CALXALUMNO).calificacion.Trim Then
                                    resultado = True
                                    dgv_datos.Rows(j).DefaultCellStyle.BackColor = Color.LightGreen
                                Else
                                    'Guardado
                                End If
                            Catch ex As Exception
                                'Guardado
                                resultado = True
                            End Try
                        Else 'Para Ordinarios
                            If facultad = "020" Then
                                'continuar y es todo en el parcial
                            ElseIf facultad = "009" Then '*Parcialacion
                                ' Continue For moves to the next grid row, so faculty 009
                                ' ordinario grades are never compared. Faculty 020 ends up the
                                ' same way because its branch is empty.
                                Continue For
                            Else
                                ' For ordinario, only the grade in column 9 is compared. Absences
                                ' are not checked.
                                If Regresa_Calificacion_Solo(row, 9).Trim <> CType(lista(i), CALXALUMNO).calificacion.Trim Then 'Comparamos columna Calif Ordinario
                                    resultado = True
                                    dgv_datos.Rows(j).DefaultCellStyle.BackColor = Color.LightGreen
                                Else
                                    'Guardado
                                End If
                            End If

                        End If
                    End If
                Next

            Next
        Else
            'Guardado
        End If

        Return resultado
    End Function

#Region "Codigo B_salir"
    Public Sub Codigo_b_salir(ByVal forma As Form, ByVal sender As Object, ByRef salirr As Comunes.SALIDA, ByRef modifico As Boolean, ByVal obj_estado_programa As Comunes.ESTADO_PROGRAMA)
        ''®''Salimos
        If Not modifico Then
            If (MessageBox.Show("¿ Está seguro que Desea SALIR ?", "AVISO", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.Yes) Then
                salirr = Comunes.SALIDA.SALIR
                forma.Close()
            Else
                salirr = Comunes.SALIDA.NO_DEFINIDO
            End If
        Else
            ' With changes, exit is offered only in FASE_MODIFICACION. In any other state the
            ' button does nothing and salirr is left unchanged.
            If obj_estado_programa = Comunes.ESTADO_PROGRAMA.FASE_MODIFICACION Then
                If (MessageBox.Show("¿ Está seguro que desea SALIR ?" & vbCrLf & vbCrLf & "Recuerde que es necesario GUARDAR los cambios realizados," & vbCrLf & vbCrLf & "Antes de SALIR.", "AVISO", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.Yes) Then
                    salirr = Comunes.SALIDA.SALIR
                    forma.Close()
                Else
                    salirr = Comunes.SALIDA.NO_DEFINIDO
                End If
            End If
        End If
    End Sub

#End Region

#Region "Columnas de la captura"
    ''' <summary>
    ''' Grid column captured for the exam. The grid holds the row number, clave_unica and
    ''' nombre_alumno, then faltasN and parcialN for each partial (grades in even columns), then the
    ''' ordinary grade and its companion: 3 partials give 4, 6, 8 for the partials and 9 for the
    ''' ordinary exam.
    ''' </summary>
    Public Function Regresa_ColumnaxTipoExamen(ByVal parcialesxmateria As Short, ByVal obj_tipo_examen As Short, ByVal ordinario As Boolean, ByVal ocultar_columnas As Boolean) As Short
        If ordinario Then
            Return (parcialesxmateria * 2) + 3
        End If
        Return (obj_tipo_examen * 2) + 2
    End Function

    ''' <summary>
    ''' Each student with every partial (type 8) gets their average in the ordinary column, weighted
    ''' by DT_Ponderacion (numero_parcial, ponderacion) when one is given. Students without all
    ''' partials are left as they are and reported.
    ''' </summary>
    Public Function Promediar_Parciales(ByVal dgv_datos As DataGridView, ByVal DT_Parciales As DataTable, ByVal parcialesxmateria As Short, ByVal DT_Ponderacion As DataTable, ByVal OBJ_COMUNES_CALIF As Comunes, ByVal facultad As String, ByVal obj_tipo_examen As Short) As String
        Dim faltan As Boolean = False
        For Each row As DataGridViewRow In dgv_datos.Rows
            Dim suma As Double = 0
            Dim pesos As Double = 0
            Dim contador As Short = 0
            For Each parcial As DataRow In DT_Parciales.Rows
                If CStr(parcial.Item("clave_unica")).Trim = CStr(row.Cells("clave_unica").Value).Trim AndAlso parcial.Item("clave_tipo_examen") = 8 AndAlso IsNumeric(parcial.Item("calificacion")) Then
                    Dim peso As Double = 1
                    If DT_Ponderacion IsNot Nothing Then
                        For Each ponderacion As DataRow In DT_Ponderacion.Rows
                            If ponderacion.Item("numero_parcial") = parcial.Item("numero_parcial") Then
                                peso = ponderacion.Item("ponderacion")
                            End If
                        Next
                    End If
                    suma += CDbl(parcial.Item("calificacion")) * peso
                    pesos += peso
                    contador += 1
                End If
            Next
            If contador >= parcialesxmateria AndAlso pesos > 0 Then
                row.Cells("calificacion").Value = OBJ_COMUNES_CALIF.Formatear_Calificacion_WEB(Math.Round(suma / pesos, 1).ToString("0.0", Globalization.CultureInfo.InvariantCulture), facultad, obj_tipo_examen, True, True)
            Else
                faltan = True
            End If
        Next
        If faltan Then
            Return "Existen Alumnos que NO tienen TODOS los PARCIALES." & vbCrLf & vbCrLf & "¿ Desea, aún así, calcular el PROMEDIO ?"
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Hides what the exam does not capture: the student's data columns; in partial capture the
    ''' partials after the one captured and the ordinary columns; in ordinary capture the absences.
    ''' ocultar hides every partial column.
    ''' </summary>
    Public Function Oculta_Columnas_Parciales(ByVal parcialesxmateria As Short, ByVal ordinario As Boolean, ByVal obj_tipo_examen As Short, ByVal dgv_datos As DataGridView, ByVal ocultar As Boolean) As DataGridView
        For Each columna As DataGridViewColumn In dgv_datos.Columns
            Select Case columna.Name
                Case "cve_carrera", "cve_plan_estudios", "generacion"
                    columna.Visible = False
                Case "calificacion", "reg_adm"
                    columna.Visible = ordinario
            End Select
        Next
        For parcial As Short = 1 To parcialesxmateria
            If dgv_datos.Columns.Contains("parcial" & parcial) Then
                dgv_datos.Columns("parcial" & parcial).Visible = Not ocultar AndAlso (ordinario OrElse parcial <= obj_tipo_examen)
            End If
            If dgv_datos.Columns.Contains("faltas" & parcial) Then
                dgv_datos.Columns("faltas" & parcial).Visible = Not ocultar AndAlso Not ordinario AndAlso parcial <= obj_tipo_examen
            End If
        Next
        Return dgv_datos
    End Function

    ''' <summary>
    ''' General locks: every column but the captured one is read-only. In ordinary capture with
    ''' weighting from the partials (TOMANDO_PARCIALES) the grade is calculated, so it is locked too
    ''' (except for Derecho's optional-partial subjects) and the weighting may be corrected.
    ''' </summary>
    Public Sub BloquearCeldasxTipoExamenxFacultad(ByVal facultad As String, ByVal obj_tipo_examen As Short, ByVal ordinario As Boolean, ByVal obj_caso_ponderacion As Short, ByVal dgv_datos As DataGridView, ByVal b_CambiarPonderacion As Button, ByVal plan As Short, ByVal carrera As String, ByVal materias_de_parciales_opcionales As Boolean)
        Dim captura As String = IIf(ordinario, "calificacion", "parcial" & obj_tipo_examen)
        For Each columna As DataGridViewColumn In dgv_datos.Columns
            If columna.Name <> captura AndAlso columna.Name <> "faltas" & obj_tipo_examen Then
                columna.ReadOnly = True
            End If
        Next
        If ordinario AndAlso obj_caso_ponderacion = Comunes.CASOS_MEDICINA.TOMANDO_PARCIALES Then
            If facultad <> "009" AndAlso Not materias_de_parciales_opcionales AndAlso dgv_datos.Columns.Contains(captura) Then
                dgv_datos.Columns(captura).ReadOnly = True
            End If
        Else
            b_CambiarPonderacion.Enabled = False
        End If
    End Sub

    ''' <summary>Locks the whole grid after an error so nothing can be captured.</summary>
    Public Sub Bloquear_CeldasxError(ByVal dgv_datos As DataGridView, ByVal obj_tipo_examen As Short, ByVal columna_activa_habilitada As Short, ByVal facultad As String)
        For Each columna As DataGridViewColumn In dgv_datos.Columns
            columna.ReadOnly = True
        Next
        dgv_datos.ClearSelection()
    End Sub

    ''' <summary>
    ''' After a grid that could not be loaded: with no students it offers to load again
    ''' (Ciclo_Reinicio) or closes (Si); with students the form stays open as it is.
    ''' </summary>
    Public Function ValidaCerrar(ByVal grupoUsuario As String, ByVal ordinario As Boolean, ByVal obj_tipo_examen As Short, ByVal dgv_datos As DataGridView, ByVal valida_sd_s As Boolean, ByVal solo_ver As Boolean, ByVal salirr As Comunes.SALIDA) As Comunes.SALIDA
        If dgv_datos.Rows.Count = 0 Then
            If MessageBox.Show("NO fué posible cargar los alumnos del grupo." & vbCrLf & vbCrLf & "¿ Desea volver a intentarlo ?", "PREGUNTA", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                Return Comunes.SALIDA.Ciclo_Reinicio
            End If
            Return Comunes.SALIDA.Si
        End If
        Return salirr
    End Function
#End Region

    ''' <summary>
    ''' Starts capture on the first row of the captured column, which becomes editable, and turns
    ''' validation on.
    ''' </summary>
    Public Sub Codigo_Iniciar_Captura2(ByVal columna_activa_habilitada As Short, ByRef iniciar_validacion As Boolean, ByRef dgv_datos As DataGridView, ByRef col_modificando As Short, ByRef ren_modificando As Short, ByVal no_clases_impartidas As Short, ByVal acta_exam As String, ByVal acta_exam_juicio As String, ByVal plan As Short, ByVal carrera As String)
        col_modificando = columna_activa_habilitada
        ren_modificando = 0
        If dgv_datos.Rows.Count > 0 AndAlso col_modificando < dgv_datos.Columns.Count Then
            dgv_datos.Columns(col_modificando).ReadOnly = False
            dgv_datos.CurrentCell = dgv_datos.Rows(ren_modificando).Cells(col_modificando)
            dgv_datos.Focus()
            iniciar_validacion = True
        End If
    End Sub

    ''' <summary>
    ''' Selects the cell once the grid has handled the key that the form's ProcessCmdKey passed on:
    ''' under Mono the grid confirms the edit without moving.
    ''' </summary>
    Public Sub Seleccionar_Celda_Tras_La_Tecla(ByVal dgv_datos As DataGridView, ByVal ren As Short, ByVal col As Short)
        dgv_datos.BeginInvoke(New MethodInvoker(Sub() dgv_datos.CurrentCell = dgv_datos.Rows(ren).Cells(col)))
    End Sub

    ''' <summary>
    ''' A confirmed grade moves ren to the student above (Up) or below (the other keys), staying
    ''' inside the grid, and that cell is selected once the grid has handled the key.
    ''' </summary>
    Public Sub Mover_Renglon_Tras_La_Tecla(ByVal dgv_datos As DataGridView, ByRef ren As Short, ByVal col As Short, ByVal keyData As Keys)
        If keyData = Keys.Up Then
            If ren > 0 Then ren -= 1
        ElseIf ren < dgv_datos.RowCount - 1 Then
            ren += 1
        End If
        Seleccionar_Celda_Tras_La_Tecla(dgv_datos, ren, col)
    End Sub

    ''' <summary>
    ''' What the group saved and has not published (table 2) goes into the grid as the published
    ''' grades do, and the date pickers take the dates saved for the exam: those of its unpublished
    ''' grades (table 11), else those of its published grades or kardex (Regresa_Fechas_Captura).
    ''' </summary>
    Public Sub Carga_Guardado_Sin_Publicar(ByVal dgv_datos As DataGridView, ByVal ds_datos As DataSet, ByVal OBJ_COMUNES_CALIF As Comunes, ByVal obj_tipo_examen As Short, ByVal ordinario As Boolean, ByVal facultad As String, ByVal clave_ciclo_escolar As String, ByVal periodo As String, ByVal clave_materia As String, ByVal clave_grupo As String, ByVal rpe_profesor As String, ByVal plan As Short, ByVal carrera As String, ByVal dtp_fecha_aplicacion As DateTimePicker, ByVal dtp_fecha_entrega As DateTimePicker)
        Dim fecha_aplicacion As String = ""
        Dim fecha_entrega As String = ""
        For Each row As DataGridViewRow In dgv_datos.Rows
            OBJ_COMUNES_CALIF.Busca_Faltas_Calificaciones_ParcialesxClaveUnica2(ds_datos.Tables(2), row.Cells("clave_unica").Value, CType(row.DataBoundItem, DataRowView).Row, obj_tipo_examen, False, 0, 0, 0, facultad, ordinario)
        Next
        OBJ_COMUNES_CALIF.Regresa_FechaxIndice_tabla(Comunes.TABLAS.FECHAS_ORD, ds_datos.Tables(Comunes.TABLAS.FECHAS_ORD), clave_materia, obj_tipo_examen, ordinario, False, fecha_aplicacion, fecha_entrega, 0, clave_grupo, My.Settings.conexion, clave_ciclo_escolar, periodo, plan, carrera, rpe_profesor, "", "", False, Comunes.SALIDA.NO)
        If fecha_aplicacion <> "" Then
            dtp_fecha_aplicacion.Value = CDate(fecha_aplicacion)
            dtp_fecha_aplicacion.Checked = True
        End If
        If fecha_entrega <> "" Then
            dtp_fecha_entrega.Value = CDate(fecha_entrega)
            dtp_fecha_entrega.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Discards the changes not yet saved: each student's cell in the captured column goes back to
    ''' the grade saved in the database, or empty.
    ''' </summary>
    Public Sub Codigo_b_cancelar(ByVal dgv_datos As DataGridView, ByVal obj_tipo_examen As Short, ByVal clave_ciclo_escolar As String, ByVal periodo As String, ByVal clave_materia As String, ByVal clave_grupo As String, ByVal rpe_profesor As String, ByVal captura_calificacion As String, ByVal col_modificando As Short, ByVal ren_modificando As Short, ByVal lab_guardando As Label, ByRef modifico As Boolean, ByVal no_clases_impartidas As Short)
        Dim ordinario As Boolean = dgv_datos.Columns.Contains("calificacion") AndAlso dgv_datos.Columns("calificacion").Visible
        If MessageBox.Show("¿ Desea CANCELAR los cambios que no han sido guardados ?", "PREGUNTA", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
            Return
        End If
        dgv_datos.CancelEdit()
        For Each row As DataGridViewRow In dgv_datos.Rows
            Dim DS As DataSet = BuscaCalificacionAlumnoBloqueado_BD(clave_ciclo_escolar, periodo, clave_materia, clave_grupo, row.Cells("clave_unica").Value, obj_tipo_examen, ordinario)
            If DS.Tables.Count = 2 Then
                row.Cells(col_modificando).Value = DS.Tables(1).Rows(0).Item("calificacion")
            Else
                row.Cells(col_modificando).Value = ""
            End If
        Next
        modifico = False
        If dgv_datos.Rows.Count > ren_modificando Then
            dgv_datos.CurrentCell = dgv_datos.Rows(ren_modificando).Cells(col_modificando)
        End If
    End Sub

#Region "Guardar"
    ''' <summary>
    ''' Saves the captured column: the partial's grade and absences (parcialN, faltasN), or the
    ''' ordinary grade (calificacion) when that column is shown, one row per student. An emptied
    ''' cell removes the saved grade. The acta number goes with the ordinary grade, the classes
    ''' taught (tb_no_clases) with the partial's; a count that is not a number fails each row, as
    ''' in Compartida's save, and the rows are named.
    ''' </summary>
    Public Sub Codigo_b_guardar(ByVal dgv_datos As DataGridView, ByVal obj_tipo_examen As Short, ByVal clave_ciclo_escolar As String, ByVal periodo As String, ByVal clave_materia As String, ByVal clave_grupo As String, ByVal rpe_profesor As String, ByVal captura_calificacion As String, ByVal lab_guardando As Label, ByRef modifico As Boolean, ByVal DT_Inscripciones As DataTable, ByVal DT_Faltas As DataTable, ByVal fecha_entrega As Date, ByVal fecha_aplicacion As Date, ByVal plan As Short, ByVal carrera As String, ByVal numero_acta As String, ByVal tb_no_clases As TextBox)
        Dim ordinario As Boolean = dgv_datos.Columns.Contains("calificacion") AndAlso dgv_datos.Columns("calificacion").Visible
        Dim columna As String = IIf(ordinario, "calificacion", "parcial" & obj_tipo_examen)
        Dim errores As String = ""

        dgv_datos.EndEdit()
        lab_guardando.Visible = True
        lab_guardando.Refresh()
        For Each row As DataGridViewRow In dgv_datos.Rows
            Dim faltas As Short = 0
            If Not ordinario AndAlso dgv_datos.Columns.Contains("faltas" & obj_tipo_examen) AndAlso IsNumeric(row.Cells("faltas" & obj_tipo_examen).Value) Then
                faltas = CShort(row.Cells("faltas" & obj_tipo_examen).Value)
            End If
            If Guarda_Calificacion_Captura_BD(ordinario, row.Cells("clave_unica").Value, clave_materia, clave_grupo, clave_ciclo_escolar, periodo, obj_tipo_examen, Convert.ToString(row.Cells(columna).Value).Trim, faltas, rpe_profesor, row.Cells("cve_plan_estudios").Value, row.Cells("cve_carrera").Value, row.Cells("generacion").Value, fecha_aplicacion, fecha_entrega, captura_calificacion, numero_acta, tb_no_clases) <> Comunes.INSERCION.TODO_BIEN Then
                errores = errores & " " & Convert.ToString(row.Cells("clave_unica").Value)
            End If
        Next
        lab_guardando.Visible = False
        lab_guardando.Refresh()

        If errores <> "" Then
            MessageBox.Show("NO fué posible guardar las calificaciones de:" & errores, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            modifico = False
        End If
    End Sub

    Private Function Guarda_Calificacion_Captura_BD(ByVal ordinario As Boolean, ByVal clave_unica As String, ByVal clave_materia As String, ByVal clave_grupo As String, ByVal clave_ciclo_escolar As String, ByVal periodo As String, ByVal no_parcial As Short, ByVal calificacion As String, ByVal faltas As Short, ByVal rpe_profesor As String, ByVal plan As Short, ByVal carrera As String, ByVal generacion As Short, ByVal fecha_aplicacion As Date, ByVal fecha_entrega As Date, ByVal modifico As String, ByVal numero_acta As String, ByVal tb_no_clases As TextBox) As Comunes.INSERCION
        Dim sqlconexion As New SqlConnection(My.Settings.conexion)
        Dim Ad As New SqlDataAdapter("Guarda_Calificacion_Captura", sqlconexion)
        Dim DT As New DataTable
        Try
            Ad.SelectCommand.CommandType = CommandType.StoredProcedure
            Ad.SelectCommand.Parameters.Add("@ordinario", SqlDbType.Int).Value = IIf(ordinario, 1, 0)
            Ad.SelectCommand.Parameters.Add("@clave_unica", SqlDbType.Int).Value = clave_unica
            Ad.SelectCommand.Parameters.Add("@clave_materia", SqlDbType.Int).Value = clave_materia
            Ad.SelectCommand.Parameters.Add("@clave_grupo", SqlDbType.Char, 3).Value = clave_grupo
            Ad.SelectCommand.Parameters.Add("@ciclo", SqlDbType.Char, 9).Value = clave_ciclo_escolar
            Ad.SelectCommand.Parameters.Add("@periodo", SqlDbType.Char, 2).Value = periodo
            Ad.SelectCommand.Parameters.Add("@no_parcial", SqlDbType.Int).Value = no_parcial
            Ad.SelectCommand.Parameters.Add("@calif", SqlDbType.Char, 4).Value = calificacion
            Ad.SelectCommand.Parameters.Add("@faltas", SqlDbType.Int).Value = faltas
            Ad.SelectCommand.Parameters.Add("@rpe", SqlDbType.Int).Value = rpe_profesor
            Ad.SelectCommand.Parameters.Add("@plan", SqlDbType.Int).Value = plan
            Ad.SelectCommand.Parameters.Add("@carrera", SqlDbType.Char, 3).Value = carrera
            Ad.SelectCommand.Parameters.Add("@generacion", SqlDbType.Int).Value = generacion
            Ad.SelectCommand.Parameters.Add("@fecha_aplicacion_examen", SqlDbType.DateTime).Value = fecha_aplicacion.Date
            Ad.SelectCommand.Parameters.Add("@fecha_entrega_calificaciones", SqlDbType.DateTime).Value = fecha_entrega.Date
            Ad.SelectCommand.Parameters.Add("@modifico", SqlDbType.VarChar, 50).Value = modifico
            Ad.SelectCommand.Parameters.Add("@fecha_modificacion", SqlDbType.DateTime).Value = Date.Now
            Ad.SelectCommand.Parameters.Add("@numero_acta", SqlDbType.VarChar, 6).Value = numero_acta
            Ad.SelectCommand.Parameters.Add("@no_clases", SqlDbType.Int).Value = Compartida.Regresa_NOClasesImpartidas(ordinario, tb_no_clases)
            sqlconexion.Open()
            Ad.Fill(DT)
            If DT.Rows.Count > 0 AndAlso DT.Rows(0).Item(0) = 1 Then
                Return Comunes.INSERCION.TODO_BIEN
            End If
            Return Comunes.INSERCION.ERROR
        Catch ex As Exception
            Return Comunes.INSERCION.NO_CONEXION
        Finally
            sqlconexion.Close()
            Ad.Dispose()
        End Try
    End Function

    ''' <summary>After a save, the saved (non-empty) cells of the captured column are locked.</summary>
    Public Function DesHabilitar_Captura_WEB(ByVal facultad As String, ByVal obj_caso_ponderacion As Short, ByVal col_modificando As Short, ByVal obj_tipo_examen As Short, ByVal dgv_datos As DataGridView, ByVal plan As Short, ByVal carrera As String) As DataGridView
        For Each row As DataGridViewRow In dgv_datos.Rows
            If Convert.ToString(row.Cells(col_modificando).Value).Trim <> "" Then
                row.Cells(col_modificando).ReadOnly = True
            End If
        Next
        Return dgv_datos
    End Function
#End Region

    ''' <summary>
    ''' A blocked student's lock state (table 0) and, when the exam's grade was already saved, that
    ''' grade with clave_unica, calificacion and fecha_modificacion (table 1, present only then).
    ''' </summary>
    Public Function BuscaCalificacionAlumnoBloqueado_BD(ByVal clave_ciclo_escolar As String, ByVal periodo As String, ByVal clave_materia As String, ByVal clave_grupo As String, ByVal clave_unica As String, ByVal obj_tipo_examen As Short, ByVal ordinario As Boolean) As DataSet
        Dim DS As New DataSet
        Dim sqlconexion As New SqlConnection(My.Settings.conexion)
        Dim Ad As New SqlDataAdapter("BuscaCalificacionAlumnoBloqueado", sqlconexion)
        Try
            Ad.SelectCommand.CommandType = CommandType.StoredProcedure
            Ad.SelectCommand.Parameters.Add("@ciclo", SqlDbType.Char, 9).Value = clave_ciclo_escolar
            Ad.SelectCommand.Parameters.Add("@periodo", SqlDbType.Char, 2).Value = periodo
            Ad.SelectCommand.Parameters.Add("@clave_materia", SqlDbType.Int).Value = clave_materia
            Ad.SelectCommand.Parameters.Add("@clave_grupo", SqlDbType.Char, 3).Value = clave_grupo
            Ad.SelectCommand.Parameters.Add("@clave_unica", SqlDbType.Int).Value = clave_unica
            Ad.SelectCommand.Parameters.Add("@tipo_examen", SqlDbType.Int).Value = obj_tipo_examen
            Ad.SelectCommand.Parameters.Add("@ordinario", SqlDbType.Int).Value = IIf(ordinario, 1, 0)
            sqlconexion.Open()
            Ad.Fill(DS)
            If DS.Tables.Count = 2 AndAlso DS.Tables(1).Rows.Count = 0 Then
                DS.Tables.RemoveAt(1)
            End If
        Catch ex As Exception
            MessageBox.Show("Ocurrió un error al buscar la calificación del alumno." & vbCrLf & ex.Message, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            sqlconexion.Close()
            Ad.Dispose()
        End Try
        Return DS
    End Function

End Module
