Partial Public Class FCapturaCalificaciones
    Inherits System.Windows.Forms.Form

#Region "Carga"
    ''' <summary>The weighting can be corrected only when the group has one registered.</summary>
    Private Sub ManejarVisibilidadBotonPonderacion(ByVal clave_ciclo_escolar As String, ByVal periodo As String, ByVal clave_materia As String, ByVal clave_grupo As String, ByVal rpe_profesor As String)
        ' DT starts empty and is set to Nothing on any failure. The visibility test at the end
        ' then hides the button both when the query fails and when it returns no weighting rows.
        Dim DT As New DataTable
        Dim Ad As New SqlDataAdapter("Consulta_Ponderaciones_Grupo", sqlconexion)
        Try
            ' clave_materia and rpe_profesor arrive as strings for Int parameters and are
            ' converted when the command runs. A non-numeric value therefore makes Fill throw,
            ' which is caught and hides the button.
            Ad.SelectCommand.CommandType = CommandType.StoredProcedure
            Ad.SelectCommand.Parameters.Add("@ciclo", SqlDbType.Char, 9).Value = clave_ciclo_escolar
            Ad.SelectCommand.Parameters.Add("@periodo", SqlDbType.Char, 2).Value = periodo
            Ad.SelectCommand.Parameters.Add("@clave_materia", SqlDbType.Int).Value = clave_materia
            Ad.SelectCommand.Parameters.Add("@clave_grupo", SqlDbType.Char, 3).Value = clave_grupo
            Ad.SelectCommand.Parameters.Add("@rpe", SqlDbType.Int).Value = rpe_profesor
            ' Opening inside Try sends a connection failure to the same Catch. Close in Finally
            ' leaves the shared connection closed for later callers, since opening an already open
            ' SqlConnection throws.
            sqlconexion.Open()
            Ad.Fill(DT)
        Catch ex As Exception
            DT = Nothing
        Finally
            sqlconexion.Close()
            Ad.Dispose()
        End Try
        b_CambiarPonderacion.Visible = DT IsNot Nothing AndAlso DT.Rows.Count > 0
    End Sub

    ''' <summary>
    ''' Loads the group's DataSet (Consulta_Capturas_BD) and the capture settings taken from it:
    ''' area (4), social service (8), exams per partial (9), enrolments (6), absences (7), classes
    ''' given (5) and one-exam subjects (14). Without data the form is set to close.
    ''' </summary>
    Private Function Cargar_Datos(ByRef DS_Datos As DataSet, ByVal clave_ciclo_escolar As String, ByVal periodo As String, ByVal clave_grupo As String, ByVal clave_materia As String, ByRef area_materia As Integer, ByRef no_clases_p1 As Short, ByRef mostrar_dialogo As Boolean, ByRef no_clases_impartidas As Short, ByRef departamento As Short, ByRef nivel_servicio_social As Short, ByVal ordinario As Boolean, ByRef DT_Ingles As DataTable, ByRef DT_Inscripciones As DataTable, ByRef bandera_es_servicio_social As Boolean) As Boolean

        ' The last flag is 1 for ordinary capture and 0 for partial capture. This query uses the
        ' connection string from settings, not the form's sqlconexion.
        DS_Datos = OBJ_COMUNES_CALIF.Consulta_Capturas_BD(clave_ciclo_escolar, periodo, clave_grupo, clave_materia, "", CShort(IIf(ordinario, 1, 0)), My.Settings.conexion)
        ' OrElse stops at the first failing test, so Tables(0) is read only once at least 17
        ' tables came back. Regresa_Area, which also fills area_materia, runs last and only when
        ' the other tests passed.
        If DS_Datos Is Nothing OrElse DS_Datos.Tables.Count < 17 OrElse DS_Datos.Tables(0).Rows.Count = 0 OrElse Compartida.Regresa_Area(DS_Datos.Tables(TABLAS.AREA), area_materia) = False Then
            ' Set before Load's Close, so FormClosing lets the form go.
            salirr = SALIDA.Si
            Return False
        End If
        ' Without that column, departamento keeps whatever value the caller passed in.
        If DS_Datos.Tables(TABLAS.AREA).Columns.Contains("clave_departamento") Then
            departamento = DS_Datos.Tables(TABLAS.AREA).Rows(0).Item("clave_departamento")
        End If
        DT_Ingles = OBJ_COMUNES_CALIF.Regresa_Claves_Ingles_TE(My.Settings.conexion)
        ' Table 8 feeds the social-service level, and any row in it marks the subject as social
        ' service.
        OBJ_COMUNES_CALIF.Regresa_NivelServicioSocial(DS_Datos.Tables(8), nivel_servicio_social)
        bandera_es_servicio_social = DS_Datos.Tables(8).Rows.Count > 0
        ' parcialesxmateria, filled from table 9, later decides how many faltas/parcial column
        ' pairs the grid gets.
        Regresa_NumeroExamenesxParcial(DS_Datos.Tables(9), parcialesxmateria)

        ' These keep references to tables inside DS_Datos, so edits made through them are also
        ' seen through the DataSet.
        DT_Inscripciones = DS_Datos.Tables(TABLAS.INSCRIP_REV)
        DT_Faltas = DS_Datos.Tables(TABLAS.FALTAS)
        DT_materias1examen = DS_Datos.Tables(TABLAS.UNEXAMEN)

        Regresa_No_Clases_Parciales(DS_Datos.Tables(TABLAS.NO_CLASES), no_clases_p1, obj_tipo_examen)

        ' Only partial capture asks about the number of partials and shows the classes given; in
        ' ordinary capture tb_no_clases keeps its text.
        If ordinario = False Then
            Mostrar_Diagolo_NumeroParciales(parcialesxmateria, mostrar_dialogo, no_clases_impartidas, ordinario)
            tb_no_clases.Text = no_clases_impartidas
        End If
        Return True
    End Function

    ''' <summary>
    ''' Builds the grid (row number, clave_unica, nombre_alumno, faltasN/parcialN per partial, the
    ''' ordinary grade and its companion, the student's data) with one row per participant.
    ''' valida_sd_s tells that some student lacks partials in ordinary capture; faltanParciales
    ''' that none has them all. False when there is nothing to capture.
    ''' </summary>
    Private Function Cargar_DatagridView(ByRef dgv As DataGridView, ByRef col_modificando As Short, ByRef ren_modificando As Short, ByRef iniciar_validacion As Boolean, ByRef salirr As SALIDA, ByRef invalidar As Boolean, ByVal columna_activa_habilitada As Short, ByVal area_materia As Integer, ByRef modifico As Boolean, ByVal ds_datos As DataSet, ByVal no_clases_impartidas As Short, ByVal no_clases_p1 As Short, ByVal mostrar_dialogo As Boolean, ByRef acta_exam As String, ByRef acta_exam_juicio As String, ByVal parcialesxmateria As Short, ByVal ordinario As Boolean, ByVal facultad As String, ByRef valida_sd_s As Boolean, ByVal clave_grado As Char, ByVal chb_no_acta As CheckBox, ByVal tb_no_acta As TextBox, ByVal DT_Inscripciones As DataTable, ByVal rpe_profesor As String, ByRef faltanParciales As Boolean, ByRef MODIFICO_SD_S As Boolean, ByVal plan As Short, ByVal carrera As String) As Boolean

        ' Columns added by name alone are String columns, so grades and absences are held as text
        ' until something converts them.
        Dim DT_gridview As New DataTable
        Dim existen_calificaciones As Boolean = False
        Dim fecha_acta_ord As String = ""
        Dim completos As Short = 0

        ' Resetting the ByRef state first means a reload starts with no pending change and with
        ' validation off, so CellValueChanged ignores the cells written during loading.
        iniciar_validacion = False
        invalidar = False
        modifico = False
        col_modificando = 0
        ren_modificando = 0
        valida_sd_s = False
        faltanParciales = False

        DT_gridview.Columns.Add("no")
        DT_gridview.Columns.Add("clave_unica")
        DT_gridview.Columns.Add("nombre_alumno")
        ' With 3 partials the columns are no, clave_unica, nombre_alumno, faltas1, parcial1,
        ' faltas2, parcial2, faltas3, parcial3, then calificacion at index 3 + 2 × 3 = 9. With 0
        ' partials the loop adds nothing and calificacion sits at index 3.
        For parcial As Short = 1 To parcialesxmateria
            DT_gridview.Columns.Add("faltas" & parcial)
            DT_gridview.Columns.Add("parcial" & parcial)
        Next
        DT_gridview.Columns.Add("calificacion")
        DT_gridview.Columns.Add("reg_adm")
        DT_gridview.Columns.Add("cve_carrera")
        DT_gridview.Columns.Add("cve_plan_estudios")
        DT_gridview.Columns.Add("generacion")

        For i As Short = 0 To ds_datos.Tables(0).Rows.Count - 1
            ' contadorParciales restarts at 0 for each participant.
            ' Inserta_Renglones_DataTablexCodigo2 adds that student's row and returns in
            ' contadorParciales how many partials it found.
            Dim contadorParciales As Short = 0
            DT_gridview = Inserta_Renglones_DataTablexCodigo2(ds_datos.Tables(0).Rows(i), DT_gridview, i, ds_datos, obj_tipo_examen, existen_calificaciones, acta_exam, fecha_acta_ord, facultad, parcialesxmateria, ordinario, clave_grado, chb_no_acta, tb_no_acta, lclave_materia_kardex_ponderacion, OBJ_COMUNES_CALIF, contadorParciales, plan, carrera)
            ' With 3 partials per subject, a student with 3 counts as complete. One with 2 does
            ' not, and in ordinary capture that sets valida_sd_s.
            If contadorParciales >= parcialesxmateria Then
                completos += 1
            ElseIf ordinario Then
                valida_sd_s = True
            End If
        Next

        dgv.DataSource = DT_gridview
        ' Sorting is turned off so row indexes such as ren_modificando keep matching the order of
        ' the DataTable.
        For Each columna As DataGridViewColumn In dgv.Columns
            columna.SortMode = DataGridViewColumnSortMode.NotSortable
        Next
        ' Carga_Guardado_Sin_Publicar runs after binding while iniciar_validacion is still False,
        ' so whatever it writes to the grid does not enable saving.
        Carga_Guardado_Sin_Publicar(dgv, ds_datos, OBJ_COMUNES_CALIF, obj_tipo_examen, ordinario, facultad, clave_ciclo_escolar, periodo, clave_materia, clave_grupo, rpe_profesor, plan, carrera, dtp_fecha_aplicacion, dtp_fecha_entrega)
        ' acta_exam comes back filled from the rows already loaded. A non-empty number shows the
        ' text box and checks the box; Visible is set here because chb_no_acta_Click only runs on
        ' a user click.
        If acta_exam <> "" Then
            tb_no_acta.Text = acta_exam
            tb_no_acta.Visible = True
            chb_no_acta.Checked = True
        End If
        acta_exam_juicio = acta_exam

        ' Derecho (faculty 020) in ordinary capture with no student holding every partial returns
        ' False and flags faltanParciales. For example, 3 partials required and each student with
        ' at most 2 takes this path; the flag also keeps Shown from selecting a cell.
        If ordinario AndAlso facultad = "020" AndAlso completos = 0 Then
            faltanParciales = True
            Return False
        End If
        ' Otherwise the result only says whether the grid has any row.
        Return dgv.Rows.Count > 0
    End Function

    ''' <summary>
    ''' Ordinary grades of faculties 009 and 010 already saved as partial rows (types 9 to 11) go
    ''' into the ordinary columns, and count as existing grades.
    ''' </summary>
    Private Function Busca_Faltas_Calificaciones_ParcialesOrdinarioxClaveUnica(ByVal DT_Parciales As DataTable, ByVal clave_unica As String, ByVal renglon As DataRow, ByVal obj_tipo_examen As Short, ByRef existen_calificaciones As Boolean, ByRef suma As Double, ByVal facultad As String, ByVal num_examenes As Short, ByRef contadorParciales As Short, ByVal ordinario As Boolean, ByVal clave_materia As String) As DataRow
        ' Partial capture returns the row untouched.
        If ordinario Then
            For Each row As DataRow In DT_Parciales.Rows
                ' Every matching row overwrites the previous one, so when a student has several
                ' such rows the last in table order wins. Rows with a null grade never erase a
                ' value.
                If CStr(row.Item("clave_unica")).Trim = clave_unica.Trim AndAlso row.Item("clave_tipo_examen") >= 9 AndAlso row.Item("calificacion") IsNot DBNull.Value Then
                    renglon("calificacion") = row.Item("calificacion")
                    ' reg_adm gets the text that Regresa_CadenaTipoSD gives for the row's
                    ' id_modalidad_sd.
                    renglon("reg_adm") = OBJ_COMUNES_CALIF.Regresa_CadenaTipoSD(row.Item("id_modalidad_sd"))
                    existen_calificaciones = True
                End If
            Next
        End If
        Return renglon
    End Function

    ''' <summary>
    ''' The ordinary grade saved in the kardex (type 1) for the subject or its kardex keys, with the
    ''' acta number and date it was saved with.
    ''' </summary>
    Private Function Busca_Calificaciones_KardexClaveUnica_WIN2(ByVal DT_Kardex As DataTable, ByVal clave_unica As String, ByVal renglon As DataRow, ByVal obj_tipo_examen As Short, ByRef existen_calificaciones As Boolean, ByRef no_acta_ord As String, ByRef fecha_acta_ord As String, ByVal suma As Double, ByVal contadorParciales As Short, ByVal facultad As String, ByVal num_examenes As Short, ByVal parcialesDerecho As Short, ByVal clave_grado As Char, ByVal lclave_materia_kardex As ArrayList, ByVal obj_participantes As DataRow, ByVal OBJ_COMUNES_CALIF As ComunesCalif.Comunes, ByVal plan As Short, ByVal carrera As String) As DataRow
        ' ordinario here is the form's member, not a parameter. A missing kardex table leaves the
        ' row as it is.
        If ordinario AndAlso DT_Kardex IsNot Nothing Then
            For Each row As DataRow In DT_Kardex.Rows
                ' A row matches for the same student, exam type 1, and either the participant's
                ' own subject or one of the kardex keys. ArrayList.Contains compares with Equals,
                ' so the list must hold trimmed strings for a key to match.
                If CStr(row.Item("clave_unica")).Trim = clave_unica.Trim AndAlso row.Item("clave_tipo_examen") = 1 AndAlso (CStr(row.Item("clave_materia")).Trim = CStr(obj_participantes("clave_materia")).Trim OrElse (lclave_materia_kardex IsNot Nothing AndAlso lclave_materia_kardex.Contains(CStr(row.Item("clave_materia")).Trim))) Then
                    renglon("calificacion") = row.Item("calificacion")
                    existen_calificaciones = True
                    ' The acta number and date are read only when the table has the column and the
                    ' value is not null; otherwise the caller's earlier values stay. When several
                    ' rows match, the last one wins.
                    If DT_Kardex.Columns.Contains("numero_acta") AndAlso row.Item("numero_acta") IsNot DBNull.Value Then
                        no_acta_ord = row.Item("numero_acta")
                    End If
                    If DT_Kardex.Columns.Contains("fecha_acta") AndAlso row.Item("fecha_acta") IsNot DBNull.Value Then
                        fecha_acta_ord = row.Item("fecha_acta")
                    End If
                End If
            Next
        End If
        Return renglon
    End Function
#End Region

#Region "Calculos"
    ''' <summary>
    ''' Ordinary capture: each student with every partial gets the average of the partials in the
    ''' ordinary column. Students without all partials are left as they are and reported.
    ''' </summary>
    Private Function Calcular_Promedio_Ordinario(ByVal DT_Parciales As DataTable, ByVal DT_Alumnos As DataTable, ByVal parcialesxmateria As Short, ByVal ordinario As Boolean, ByVal facultad As String, ByVal obj_tipo_examen As Short, ByVal lclave_materia_kardex_ponderacion As ArrayList, ByVal plan As Short, ByVal carrera As String) As String
        ' Partial capture and a grid without the calificacion column both return an empty message,
        ' which callers read as success. In that case Calcular_SD_Derecho_WIN reports the data as
        ' complete.
        If ordinario = False OrElse Not dgv_datos.Columns.Contains("calificacion") Then
            Return ""
        End If
        ' The averaging works on dgv_datos itself. The string it returns lists the students left
        ' without an average, and the callers show it.
        Return Promediar_Parciales(dgv_datos, DT_Parciales, parcialesxmateria, Nothing, OBJ_COMUNES_CALIF, facultad, obj_tipo_examen)
    End Function

    ''' <summary>
    ''' Derecho: the same average of the partials; base_datos_completa tells whether every student
    ''' had them all.
    ''' </summary>
    Private Function Calcular_SD_Derecho_WIN(ByVal DT_Parciales As DataTable, ByVal DT_Alumnos As DataTable, ByVal parcialesxmateria As Short, ByVal DS_Ponderaciones As DataSet, ByRef base_datos_completa As Boolean, ByVal mostrar As Boolean, ByVal OBJ_COMUNES_CALIF As ComunesCalif.Comunes, ByVal materias_de_parciales_opcionales As Boolean) As String
        ' Ordinary mode is forced to True here, whatever the form's own setting; the faculty and
        ' exam type come from the form's members.
        Dim msg As String = Calcular_Promedio_Ordinario(DT_Parciales, DT_Alumnos, parcialesxmateria, True, facultad, obj_tipo_examen, lclave_materia_kardex_ponderacion, plan, carrera)
        base_datos_completa = (msg = "")
        Return msg
    End Function
#End Region

#Region "Teclado"
    ''' <summary>
    ''' Enter and the arrows confirm the cell being captured (CellEndEdit formats it) and move the
    ''' row; Down on the last row goes to the absences and back (ValidarRenglon_Faltas_o_Parciales).
    ''' An absence must be a whole number; the grid takes the focus back from the message that says so.
    ''' </summary>
    Private Function Codigo_ProcessCmdKey(ByRef dgv_datos As DataGridView, ByRef col_modificando As Short, ByRef ren_modificando As Short, ByVal obj_areas As AREAS, ByRef area_materia As Integer, ByRef iniciar_validacion As Boolean, ByVal msg As Message, ByVal keyData As Keys, ByRef obj_tipo_examen As Short, ByVal clave_ciclo_escolar As String, ByVal periodo As String, ByVal clave_materia As String, ByVal clave_grupo As String, ByVal rpe_profesor As String, ByVal captura_calificacion As String, ByVal lab_guardando As Label, ByRef modifico As Boolean, ByRef obj_tipo_validacion As TIPO_VALIDACION, ByRef departamento As Short, ByRef nivel_servicio_social As Short, ByVal nivel_materia As Short, ByVal DT_Ingles As DataTable, ByVal OBJ_COMUNES_CALIF As ComunesCalif.Comunes, ByVal facultad As String, ByVal esta_escrito_sd As Boolean, ByVal ordinario As Boolean, ByVal bandera_es_servicio_social As Boolean, ByRef invalidar As Boolean) As RET_VAL

        ' Nothing is done before loading finishes, on an empty grid, or when the grid neither has
        ' the focus nor is editing.
        If iniciar_validacion = False OrElse dgv_datos.RowCount = 0 OrElse (dgv_datos.Focused = False AndAlso dgv_datos.IsCurrentCellInEditMode = False) Then
            Return RET_VAL.INCORRECTO
        End If
        ' Keys other than Enter, Up and Down are left alone and reported as CORRECTO.
        If keyData <> Keys.Enter AndAlso keyData <> Keys.Up AndAlso keyData <> Keys.Down Then
            Return RET_VAL.CORRECTO
        End If
        ' The row the grid is really on: under Mono it confirms the edit without moving.
        If dgv_datos.CurrentCell IsNot Nothing Then ren_modificando = dgv_datos.CurrentCell.RowIndex
        ' EndEdit commits the typed text to the cell value. Without it, the absence check below
        ' would read the value from before the edit.
        dgv_datos.EndEdit()

        If OBJ_COMUNES_CALIF.Es_Faltas(col_modificando, ordinario) Then
            obj_tipo_validacion = TIPO_VALIDACION.FALTAS_NO_CLASES
            Dim faltas As Object = dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value
            ' Like with *[!0-9]* matches any text holding a non-digit. After Trim, "12" and " 3 "
            ' pass, "3.5" and "-1" fail, and an empty cell passes.
            If faltas IsNot DBNull.Value AndAlso faltas IsNot Nothing AndAlso CStr(faltas).Trim Like "*[!0-9]*" Then
                invalidar = True
                MessageBox.Show("Solamente se Permiten Números", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' The cell is cleared and the row is not moved, so the same student's absence
                ' stays selected.
                dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value = ""
                dgv_datos.Focus()
                Return RET_VAL.INCORRECTO
            End If
        Else
            obj_tipo_validacion = TIPO_VALIDACION.CALIFICACION
        End If

        ' Up on the first row of an absence column, and Down on the last row, hand over to
        ' ValidarRenglon_Faltas_o_Parciales. With 30 rows, Down on row 29 gives 29 + 1 > 29 and
        ' goes there instead of moving.
        If keyData = Keys.Up Then
            If ren_modificando = 0 AndAlso OBJ_COMUNES_CALIF.Es_Faltas(col_modificando, ordinario) Then
                ValidarRenglon_Faltas_o_Parciales(obj_tipo_examen, dgv_datos, ren_modificando, col_modificando, obj_tipo_validacion, iniciar_validacion, "UP", True)
            ElseIf ren_modificando > 0 Then
                ren_modificando -= 1
            Else
                ' Up on the first row of a grade column stays where it is.
                Return RET_VAL.CORRECTO
            End If
        ElseIf ren_modificando + 1 > dgv_datos.RowCount - 1 Then
            ValidarRenglon_Faltas_o_Parciales(obj_tipo_examen, dgv_datos, ren_modificando, col_modificando, obj_tipo_validacion, iniciar_validacion, "DOWN", True)
        Else
            ren_modificando += 1
        End If
        ' Validation is switched back on whatever ValidarRenglon_Faltas_o_Parciales did with it.
        iniciar_validacion = True

        Seleccionar_Celda_Tras_La_Tecla(dgv_datos, ren_modificando, col_modificando)
        Return RET_VAL.CORRECTO
    End Function

    ''' <summary>0 disables capture and its buttons (e.g. when the weighting was removed); 1 enables them.</summary>
    Private Sub Deshabilita_Controles(ByVal habilitar As Short)
        ' Only 0 and 1 are meaningful: any other value, such as 2, leaves the grid editable while
        ' disabling every button.
        dgv_datos.ReadOnly = (habilitar = 0)
        b_guardar.Enabled = (habilitar = 1)
        b_calcular.Enabled = (habilitar = 1)
        b_CambiarPonderacion.Enabled = (habilitar = 1)
        bRecalcular.Enabled = (habilitar = 1)
    End Sub
#End Region

#Region "Eventos"
    Private Sub FCapturaCalificaciones_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' A col_modificando of 0 means no capture column was set, and then neither focus nor logo
        ' is handled.
        If dgv_datos.Rows.Count > 0 AndAlso col_modificando > 0 Then
            ' Derecho ordinary capture with missing partials gets no selected cell.
            If Not (facultad = "020" AndAlso ordinario AndAlso faltanParciales) Then
                dgv_datos.Focus()
                dgv_datos.Rows(ren_modificando).Cells(col_modificando).Selected = True
            End If
            ' Faculties 009 and 020 use bundled images. Any other faculty takes its logo from the
            ' database, and when no row comes back the current image stays.
            If facultad = "009" Then
                pb_logotipo.BackgroundImage = My.Resources.logo_medicinaPng
            ElseIf facultad = "020" Then
                pb_logotipo.BackgroundImage = My.Resources.Derecho
            Else
                Dim dtlogos_fe As DataTable = Compartida.Consulta_Facultad_FE(sqlconexion)
                If dtlogos_fe IsNot Nothing AndAlso dtlogos_fe.Rows.Count > 0 Then
                    pb_logotipo.BackgroundImage = Compartida.Carga_Imagen_Bitmap(dtlogos_fe.Rows(0))
                End If
            End If
            pb_logotipo.BackgroundImageLayout = ImageLayout.Stretch
        End If
        ' IIf is a function, so both Verifica calls run before one result is chosen. The lock
        ' applies only with more than 16 tables and a capture column.
        If ds_datos IsNot Nothing AndAlso ds_datos.Tables.Count > 16 AndAlso col_modificando > 0 AndAlso IIf(ordinario, VerificaestaActivoPagosCapturaFinales(ds_datos), VerificaestaActivoPagosCapturaParciales(ds_datos)) Then
            ' Students in arrears are locked, then coloured by why: extension or overdue.
            BloqueaMorosos(dgv_datos, col_modificando, ds_datos)
            MuestraMorosos(dgv_datos, col_modificando, ds_datos)
        End If
    End Sub

    Private Sub b_guardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_guardar.Click
        Dim mensaje_error As String = ""
        Dim existen_datos As Boolean = True

        ' Clears the error box from a previous attempt.
        tb_errores.Text = ""
        ' Checks run in order and stop at the first failure: both pickers must be checked, then
        ' Compara_Fecha runs on the pair, then each date is checked against the school cycle. Each
        ' later check runs only while the message is still empty.
        If Not dtp_fecha_aplicacion.Checked Then
            mensaje_error = "Es necesario seleccionar la FECHA DE APLICACIÓN DEL EXAMEN."
        ElseIf Not dtp_fecha_entrega.Checked Then
            mensaje_error = "Es necesario seleccionar la FECHA DE ENTREGA DE CALIFICACIONES."
        Else
            mensaje_error = OBJ_COMUNES_CALIF.Compara_Fecha(dtp_fecha_aplicacion.Value, " APLICACIÓN DEL EXAMEN ", dtp_fecha_entrega.Value, " ENTREGA DE CALIFICACIONES ")
            If mensaje_error = "" Then
                mensaje_error = OBJ_COMUNES_CALIF.Valida_Fecha(dtp_fecha_aplicacion.Value, DT_fechas_ciclo_escolar, clave_ciclo_escolar, periodo, " APLICACIÓN DEL EXAMEN.")
            End If
            If mensaje_error = "" Then
                mensaje_error = OBJ_COMUNES_CALIF.Valida_Fecha(dtp_fecha_entrega.Value, DT_fechas_ciclo_escolar, clave_ciclo_escolar, periodo, " ENTREGA DE CALIFICACIONES.")
            End If
        End If
        If mensaje_error <> "" Then
            MessageBox.Show(mensaje_error, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If
        ' A failed acta check stops before anything is saved.
        If Compartida.Validar_No_Acta(tb_no_acta, existen_datos, acta, chb_no_acta, ordinario) = False Then
            Return
        End If

        ' When modifico comes back False, capture is locked through DesHabilitar_Captura_WEB,
        ' which returns the grid to use, and both buttons are disabled. If modifico stays True,
        ' the form remains editable.
        Codigo_b_guardar(dgv_datos, obj_tipo_examen, clave_ciclo_escolar, periodo, clave_materia, clave_grupo, rpe_profesor, captura_calificacion, lab_guardando, modifico, DT_Inscripciones, DT_Faltas, dtp_fecha_entrega.Value, dtp_fecha_aplicacion.Value, plan, carrera, acta, tb_no_clases)
        If modifico = False Then
            dgv_datos = DesHabilitar_Captura_WEB(facultad, obj_caso_ponderacion, col_modificando, obj_tipo_examen, dgv_datos, plan, carrera)
            b_guardar.Enabled = False
            b_cancelar.Enabled = False
            ' Derecho ordinary capture also locks the cells of students without every partial,
            ' using tables 1 and 0.
            If facultad = "020" AndAlso ordinario Then
                BloqueaCeldasSinTodosParciales(ds_datos.Tables(1), ds_datos.Tables(0), parcialesxmateria, dgv_datos, col_modificando)
            End If
        End If
    End Sub

    Private Sub b_cancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_cancelar.Click
        ' Same rule as saving: modifico False after the call disables both buttons.
        Codigo_b_cancelar(dgv_datos, obj_tipo_examen, clave_ciclo_escolar, periodo, clave_materia, clave_grupo, rpe_profesor, captura_calificacion, col_modificando, ren_modificando, lab_guardando, modifico, no_clases_impartidas)
        If modifico = False Then
            b_guardar.Enabled = False
            b_cancelar.Enabled = False
        End If
    End Sub

    Private Sub b_salir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_salir.Click
        Codigo_b_salir(Me, sender, salirr, modifico, obj_estado_programa)
    End Sub

    Private Sub b_calcular_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_calcular.Click
        ' Ignored before loading ends or when there is no data.
        If iniciar_validacion = False OrElse ds_datos Is Nothing OrElse ds_datos.Tables.Count = 0 Then
            Return
        End If
        ' Only a Yes runs the average; any message returned lists the students that could not be
        ' averaged.
        If MessageBox.Show("¿ Está seguro que desea CALCULAR EL PROMEDIO ?", "PREGUNTA", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            Dim mensaje As String = Calcular_Promedio_Ordinario(ds_datos.Tables(1), ds_datos.Tables(0), parcialesxmateria, ordinario, facultad, obj_tipo_examen, lclave_materia_kardex_ponderacion, plan, carrera)
            If mensaje <> "" Then
                MessageBox.Show(mensaje, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            End If
        End If
    End Sub

    Private Sub bRecalcular_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bRecalcular.Click
        Dim base_datos_completa As Boolean
        ' Validation is off while the averages are written, so CellValueChanged does not react to
        ' them. Saving is then enabled and modifico set directly, even when the message reports
        ' missing partials.
        iniciar_validacion = False
        Dim mensaje As String = Calcular_SD_Derecho_WIN(ds_datos.Tables(1), ds_datos.Tables(0), parcialesxmateria, DS_Ponderaciones, base_datos_completa, False, OBJ_COMUNES_CALIF, False)
        iniciar_validacion = True
        If mensaje <> "" Then
            MessageBox.Show(mensaje, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        b_guardar.Enabled = True
        modifico = True
    End Sub

    ''' <summary>
    ''' Corrects the weighting: averaging the partials again (9) recalculates the ordinary grade;
    ''' capturing the ordinary exam (10) opens its column.
    ''' </summary>
    Private Sub b_CambiarPonderacion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_CambiarPonderacion.Click
        ' The dialog's option is compared with exam-type values. 9 averages again and locks the
        ' capture column so the computed grades are not typed over; 10 opens that column; any
        ' other value changes nothing.
        Dim opcion As Short = New FCorregir(FCorregir.PONDERACION.CAPTURAR_PROM).Mostrar_Dlg_FCorregir()
        If opcion = TIPOSEXAMEN_MEDICINA.PROM_PARCIAL Then
            Dim mensaje As String = Calcular_Promedio_Ordinario(ds_datos.Tables(1), ds_datos.Tables(0), parcialesxmateria, ordinario, facultad, obj_tipo_examen, lclave_materia_kardex_ponderacion, plan, carrera)
            If mensaje <> "" Then
                MessageBox.Show(mensaje, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            dgv_datos.Columns(col_modificando).ReadOnly = True
        ElseIf opcion = TIPOSEXAMEN_MEDICINA.PARCIAL_ORDINARIO Then
            dgv_datos.Columns(col_modificando).ReadOnly = False
            dgv_datos.Focus()
        End If
    End Sub

    Private Sub b_ver_parciales_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_ver_parciales.Click
        ' Each parcialN column toggles on its own, and a name missing from the grid is skipped.
        For parcial As Short = 1 To parcialesxmateria
            If dgv_datos.Columns.Contains("parcial" & parcial) Then
                dgv_datos.Columns("parcial" & parcial).Visible = Not dgv_datos.Columns("parcial" & parcial).Visible
            End If
        Next
    End Sub

    Private Sub chb_no_acta_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chb_no_acta.Click
        ' Click fires only for user clicks, so setting Checked in code does not reach here.
        tb_no_acta.Visible = chb_no_acta.Checked
        If chb_no_acta.Checked Then
            tb_no_acta.Focus()
        End If
    End Sub

    Private Sub chb_no_faltas_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chb_no_faltas.CheckStateChanged
        ' habilito_modificar follows the text box's enabled state, and tb_no_clases_TextChanged
        ' needs it before counting an edit.
        tb_no_clases.Enabled = (chb_no_faltas.CheckState = CheckState.Checked)
        habilito_modificar = tb_no_clases.Enabled
    End Sub

    Private Sub tb_no_clases_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tb_no_clases.TextChanged
        ' Both flags must be on, so the text set while loading does not mark the form as modified.
        If iniciar_validacion = True AndAlso habilito_modificar = True Then
            b_guardar.Enabled = True
            b_cancelar.Enabled = True
            modifico = True
        End If
    End Sub

    Private Sub dgv_datos_CellValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv_datos.CellValueChanged
        ' Cell writes made while iniciar_validacion is False, such as during loading or
        ' recalculating, leave the save buttons as they are.
        If iniciar_validacion = True Then
            b_guardar.Enabled = True
            b_cancelar.Enabled = True
            modifico = True
        End If
    End Sub

    Private Sub dgv_datos_ColumnHeaderMouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgv_datos.ColumnHeaderMouseClick
        If iniciar_validacion = True AndAlso dgv_datos.Rows.Count > 0 Then
            ' A header click puts the current cell back on the capture cell, keeping
            ' ren_modificando and col_modificando in step with the grid.
            dgv_datos.CurrentCell = dgv_datos.Rows(ren_modificando).Cells(col_modificando)
        End If
    End Sub

    Private Sub dgv_datos_DataError(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgv_datos.DataError
        ' The grid's formatting and parsing errors are dropped without an exception or a message.
        e.ThrowException = False
    End Sub

    ''' <summary>
    ''' MouseCaptureChanged of either picker also re-runs the test, not only a change of value.
    ''' Unchecking a date never disables saving here.
    ''' </summary>
    Private Sub dtp_fecha_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtp_fecha_aplicacion.ValueChanged, dtp_fecha_entrega.ValueChanged, dtp_fecha_aplicacion.MouseCaptureChanged, dtp_fecha_entrega.MouseCaptureChanged
        ' A checked date is a change that can be saved.
        If iniciar_validacion = True AndAlso CType(sender, DateTimePicker).Checked Then
            b_guardar.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Each button inverts its colours while the pointer is over it, and restores a white
    ''' background with coloured text when the pointer leaves.
    ''' </summary>
    Private Sub b_guardar_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles b_guardar.MouseLeave
        b_guardar.ForeColor = Color.Blue
        b_guardar.BackColor = Color.White
    End Sub

    Private Sub b_guardar_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles b_guardar.MouseMove
        b_guardar.ForeColor = Color.White
        b_guardar.BackColor = Color.Blue
    End Sub

    Private Sub b_salir_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles b_salir.MouseLeave
        b_salir.ForeColor = Color.Red
        b_salir.BackColor = Color.White
    End Sub

    Private Sub b_salir_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles b_salir.MouseMove
        b_salir.ForeColor = Color.White
        b_salir.BackColor = Color.Red
    End Sub

    Private Sub b_calcular_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles b_calcular.MouseLeave
        b_calcular.ForeColor = Color.Green
        b_calcular.BackColor = Color.White
    End Sub

    Private Sub b_calcular_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles b_calcular.MouseMove
        b_calcular.ForeColor = Color.White
        b_calcular.BackColor = Color.Green
    End Sub

    ''' <summary>
    ''' bRecalcular and b_CambiarPonderacion share orange; b_guardar and b_ver_parciales share blue.
    ''' </summary>
    Private Sub bRecalcular_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles bRecalcular.MouseLeave
        bRecalcular.ForeColor = Color.Orange
        bRecalcular.BackColor = Color.White
    End Sub

    Private Sub bRecalcular_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles bRecalcular.MouseMove
        bRecalcular.ForeColor = Color.White
        bRecalcular.BackColor = Color.Orange
    End Sub

    Private Sub b_CambiarPonderacion_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles b_CambiarPonderacion.MouseLeave
        b_CambiarPonderacion.ForeColor = Color.Orange
        b_CambiarPonderacion.BackColor = Color.White
    End Sub

    Private Sub b_CambiarPonderacion_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles b_CambiarPonderacion.MouseMove
        b_CambiarPonderacion.ForeColor = Color.White
        b_CambiarPonderacion.BackColor = Color.Orange
    End Sub

    Private Sub b_ver_parciales_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles b_ver_parciales.MouseLeave
        b_ver_parciales.ForeColor = Color.Blue
        b_ver_parciales.BackColor = Color.White
    End Sub

    Private Sub b_ver_parciales_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles b_ver_parciales.MouseMove
        b_ver_parciales.ForeColor = Color.White
        b_ver_parciales.BackColor = Color.Blue
    End Sub
#End Region

End Class
