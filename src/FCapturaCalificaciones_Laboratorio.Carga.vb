Partial Public Class FCapturaCalificaciones_Laboratorio
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Typed as AREAS, these values reach ValidarDatos through the obj_areas parameter of
    ''' Codigo_ProcessCmdKey.
    ''' </summary>
    Public Enum AREAS As Integer
        OTRA = -1
        DUI = 4
        SS = 5
    End Enum

    Public Enum CASOS_PRUEBAS As Integer
        NORMAL = 0
        SIN_KARDEX = 1
    End Enum

    ''' <summary>Weighting cases as the grades system hands them in (obj_caso_ponderacion1).</summary>
    Public Enum ObjSistemaPonderacion As Short
        ''' <summary>
        ''' Taken from CASOS_MEDICINA rather than written as a number, so this case keeps the same
        ''' value as that enum.
        ''' </summary>
        Parciales1Examen = CASOS_MEDICINA.TOMANDO_PARCIALES
        Parciales3Examen3 = 4
    End Enum

#Region "Carga"
    ''' <summary>
    ''' Loads the group's DataSet (Consulta_Capturas_BD) and the capture settings taken from it:
    ''' area (4), social service (8), exams per partial (9), enrolments (6), absences (7) and classes
    ''' given (5). Without data the form is set to close.
    ''' </summary>
    Private Function Cargar_Datos(ByRef DS_Datos As DataSet, ByVal clave_ciclo_escolar As String, ByVal periodo As String, ByVal clave_grupo As String, ByVal clave_materia As String, ByRef area_materia As Integer, ByRef no_clases_p1 As Short, ByRef mostrar_dialogo As Boolean, ByRef no_clases_impartidas As Short, ByRef departamento As Short, ByRef nivel_servicio_social As Short, ByVal ordinario As Boolean, ByRef DT_Ingles As DataTable, ByRef DT_Inscripciones As DataTable, ByRef bandera_es_servicio_social As Boolean) As Boolean

        ' The ordinary flag travels as a Short (1 ordinary, 0 partial). DS_Datos is ByRef, so the
        ' caller receives whatever came back, even when the checks below reject it.
        DS_Datos = OBJ_COMUNES_CALIF.Consulta_Capturas_BD(clave_ciclo_escolar, periodo, clave_grupo, clave_materia, "", CShort(IIf(ordinario, 1, 0)), My.Settings.conexion)
        ' OrElse short-circuits, so Tables(4) is touched only once 17 or more tables are known to
        ' exist. Regresa_Area both validates table 4 and fills area_materia through its ByRef
        ' argument. No participants in table 0 also counts as no data.
        If DS_Datos Is Nothing OrElse DS_Datos.Tables.Count < 17 OrElse DS_Datos.Tables(0).Rows.Count = 0 OrElse Compartida.Regresa_Area(DS_Datos.Tables(4), area_materia) = False Then
            ' Set before Load's Close, so FormClosing lets the form go.
            salirr = SALIDA.CerrarForma
            ' Returning False leaves the ByRef outputs other than DS_Datos and area_materia as the
            ' caller passed them.
            Return False
        End If
        ' Without the column, departamento keeps the value the caller passed in. Only the first
        ' row of table 4 is read.
        If DS_Datos.Tables(4).Columns.Contains("clave_departamento") Then
            departamento = DS_Datos.Tables(4).Rows(0).Item("clave_departamento")
        End If
        ' Loaded from the connection alone, independently of the cycle, group or subject.
        DT_Ingles = OBJ_COMUNES_CALIF.Regresa_Claves_Ingles_TE(My.Settings.conexion)
        OBJ_COMUNES_CALIF.Regresa_NivelServicioSocial(DS_Datos.Tables(8), nivel_servicio_social)
        ' The flag depends only on whether table 8 has rows, not on the level
        ' Regresa_NivelServicioSocial returned.
        bandera_es_servicio_social = DS_Datos.Tables(8).Rows.Count > 0
        ' Fills the form field parcialesxmateria, which Cargar_DatagridView and the average
        ' calculations later receive as the number of partials a student needs.
        Regresa_NumeroExamenesxParcial(DS_Datos.Tables(9), parcialesxmateria)
        DT_Inscripciones = DS_Datos.Tables(6)
        ' DT_Faltas and DT_materias1examen are form fields set directly, unlike DT_Inscripciones,
        ' which goes back through its ByRef parameter.
        DT_Faltas = DS_Datos.Tables(7)
        DT_materias1examen = DS_Datos.Tables(14)
        ' Also sets the form field obj_tipo_examen, which Cargar_DatagridView uses to name the
        ' capture column, so this must run first.
        Regresa_No_Clases_Parciales(DS_Datos.Tables(5), no_clases_p1, obj_tipo_examen)
        ' A registered class count replaces asking for it. For example, no_clases_p1 = 12 gives
        ' mostrar_dialogo False and no_clases_impartidas 12. Zero leaves both as the caller passed
        ' them.
        If no_clases_p1 <> 0 Then
            mostrar_dialogo = False
            no_clases_impartidas = no_clases_p1
        End If
        ' Only partial capture shows the number of classes. The Short is converted implicitly to
        ' text.
        If ordinario = False Then
            tb_no_clases.Text = no_clases_impartidas
        End If
        Return True
    End Function

    ''' <summary>
    ''' Builds the grid (row number, clave_unica, nombre_alumno, the captured grade in column 3 -
    ''' parcialN in partial capture, calificacion in ordinary capture - its companion and the
    ''' student's data) with one row per participant. parciales_faltantes tells that some student
    ''' lacks partials in ordinary capture; faltanParciales that none has them all.
    ''' </summary>
    Private Function Cargar_DatagridView(ByRef dgv As DataGridView, ByRef col_modificando As Short, ByRef ren_modificando As Short, ByRef iniciar_validacion As Boolean, ByRef salirr As SALIDA, ByRef invalidar As Boolean, ByVal columna_activa_habilitada As Short, ByVal area_materia As Integer, ByRef modifico As Boolean, ByVal ds_datos As DataSet, ByVal no_clases_impartidas As Short, ByVal no_clases_p1 As Short, ByVal mostrar_dialogo As Boolean, ByRef lactaInicial As String, ByRef lacta As String, ByVal parcialesxmateria As Short, ByVal ordinario As Boolean, ByVal facultad As String, ByRef parciales_faltantes As Boolean, ByVal clave_grado As Char, ByVal chb_no_acta As CheckBox, ByVal tb_no_acta As TextBox, ByVal DT_Inscripciones As DataTable, ByVal rpe_profesor As String, ByRef faltanParciales As Boolean, ByRef BanderaSoloVer As Boolean, ByVal plan As Short, ByVal carrera As String) As Boolean

        ' DataTable.Columns.Add(name) creates String columns, so every grid value, grades
        ' included, is held as text.
        Dim DT_gridview As New DataTable
        Dim completos As Short = 0
        ' The capture column's name depends on the mode. In ordinary capture it is "calificacion".
        ' Otherwise it is "parcial" plus the exam type, e.g. obj_tipo_examen 2 gives "parcial2".
        ' It becomes column index 3 of the grid.
        Dim captura As String = IIf(ordinario, "calificacion", "parcial" & obj_tipo_examen)

        ' Validation stays off while the grid is rebuilt. This method never turns it back on.
        iniciar_validacion = False
        invalidar = False
        modifico = False
        parciales_faltantes = False
        faltanParciales = False
        ' Reset on the shared object before the per-student searches below.
        OBJ_COMUNES_CALIF.Captura_Con_Faltas = False

        For Each columna As String In New String() {"no", "clave_unica", "nombre_alumno", captura, "reg_adm", "cve_carrera", "cve_plan_estudios", "generacion"}
            DT_gridview.Columns.Add(columna)
        Next
        ' The counter is a Short, so the participant count must fit in that range.
        For i As Short = 0 To ds_datos.Tables(0).Rows.Count - 1
            Dim participante As DataRow = ds_datos.Tables(0).Rows(i)
            Dim renglon As DataRow = DT_gridview.NewRow
            Dim existen_calificaciones As Boolean = False
            Dim suma As Double = 0
            Dim contadorParciales As Short = 0
            Dim parcialesDerecho As Short = 0
            ' Row numbers are 1-based text, matching the position in table 0.
            renglon(0) = CStr(i + 1)
            For Each columna As String In New String() {"clave_unica", "cve_carrera", "cve_plan_estudios", "generacion"}
                renglon(columna) = participante(columna)
            Next
            renglon("nombre_alumno") = participante("alumno")
            ' The helper fills grades and absences from table 1 into the row and returns the row.
            ' It also reports the partials counted through contadorParciales, which is the only
            ' one of its ByRef results used here.
            renglon = OBJ_COMUNES_CALIF.Busca_Faltas_Calificaciones_ParcialesxClaveUnica2(ds_datos.Tables(1), participante("clave_unica"), renglon, obj_tipo_examen, existen_calificaciones, suma, contadorParciales, parcialesDerecho, facultad, ordinario, , , plan, carrera)
            ' The ordinario test comes first, so partial capture never touches the "calificacion"
            ' column, which exists only in ordinary capture. Every kardex row of type 1 for the
            ' student overwrites the grade, so with duplicates the last one wins.
            For Each kardex As DataRow In ds_datos.Tables(3).Rows
                If ordinario AndAlso CStr(kardex("clave_unica")) = CStr(participante("clave_unica")) AndAlso kardex("clave_tipo_examen") = 1 Then
                    renglon("calificacion") = kardex("calificacion")
                    ' The kardex row supplies the acta values written into lactaInicial and lacta.
                    Regresa_No_Fecha_Acta(lactaInicial, lacta, kardex)
                End If
            Next
            DT_gridview.Rows.Add(renglon)
            ' A student is complete with at least parcialesxmateria partials. With 3 required and
            ' 2 found, ordinary capture sets parciales_faltantes, while partial capture only
            ' leaves completos unchanged.
            If contadorParciales >= parcialesxmateria Then
                completos += 1
            ElseIf ordinario Then
                parciales_faltantes = True
            End If
        Next

        ' Bound only after every row is built, so the grid receives the finished table.
        dgv.DataSource = DT_gridview
        ' With sorting disabled, grid row indexes stay in table 0's order. ren_modificando relies
        ' on that to find the same student in both.
        For Each columna As DataGridViewColumn In dgv.Columns
            columna.SortMode = DataGridViewColumnSortMode.NotSortable
        Next
        ' An empty lactaInicial keeps whatever acta number the text box already had.
        If lactaInicial <> "" Then
            tb_no_acta.Text = lactaInicial
        End If
        ' Only faculty "020" in ordinary capture rejects a group where no student has all
        ' partials. The grid is already bound at this point. faltanParciales lets the caller tell
        ' this case from an empty grid.
        If ordinario AndAlso facultad = "020" AndAlso completos = 0 Then
            faltanParciales = True
            Return False
        End If
        ' True when the grid received at least one row.
        Return dgv.Rows.Count > 0
    End Function
#End Region

#Region "Calculos"
    ''' <summary>
    ''' Ordinary capture: each student with every partial gets the average of the partials in the
    ''' ordinary column. Students without all partials are left as they are and reported.
    ''' </summary>
    Private Function Calcular_Promedio_Ordinario(ByVal DT_Parciales As DataTable, ByVal DT_Alumnos As DataTable, ByVal parcialesxmateria As Short, ByVal ordinario As Boolean, ByVal facultad As String, ByVal obj_tipo_examen As Short, ByVal lclave_materia_kardex_ponderacion As ArrayList, ByVal plan As Short, ByVal carrera As String) As String
        Dim promedio As Boolean = True
        ' An empty string means "nothing to report" and is also what partial capture gets, so
        ' callers cannot tell a skipped calculation from a clean one.
        If ordinario = False Then
            Return ""
        End If
        ' The weighting comes from the form fields DS_Ponderaciones and obj_caso_ponderacion.
        ' Nothing goes in for the kardex partials and the weighting table, so Promediar_Parciales
        ' receives no DT_Ponderacion.
        Return Calcular_Promedio(DT_Parciales, DT_Alumnos, parcialesxmateria, DS_Ponderaciones, promedio, OBJ_COMUNES_CALIF, obj_caso_ponderacion, Nothing, Nothing)
    End Function

    ''' <summary>Derecho: the same average; base_datos_completa tells whether every student had all partials.</summary>
    Private Function Calcular_SD_Derecho_WIN(ByVal DT_Parciales As DataTable, ByVal DT_Alumnos As DataTable, ByVal parcialesxmateria As Short, ByVal DS_Ponderaciones As DataSet, ByRef base_datos_completa As Boolean, ByVal mostrar As Boolean, ByVal OBJ_COMUNES_CALIF As ComunesCalif.Comunes, ByVal materias_de_parciales_opcionales As Boolean) As String
        ' Ordinary mode is forced to True, so the average is attempted whatever the form's mode.
        ' Faculty, exam type, plan and career come from the form fields.
        Dim msg As String = Calcular_Promedio_Ordinario(DT_Parciales, DT_Alumnos, parcialesxmateria, True, facultad, obj_tipo_examen, lclave_materia_kardex_ponderacion, plan, carrera)
        ' Complete means no message came back. For example, a report of students lacking partials
        ' makes it False.
        base_datos_completa = (msg = "")
        Return msg
    End Function

    ''' <summary>
    ''' Average of each student's partials (type 8) in the ordinary column, weighted by the
    ''' registered weighting (numero_parcial, ponderacion) when there is one. Students without all
    ''' partials are reported; promedio False when the calculation could not be done.
    ''' </summary>
    Private Function Calcular_Promedio(ByVal DT_Parciales As DataTable, ByVal DT_Alumnos As DataTable, ByVal parcialesxmateria As Short, ByVal DS_Ponderaciones As DataSet, ByRef promedio As Boolean, ByVal OBJ_COMUNES_CALIF As ComunesCalif.Comunes, ByVal obj_caso_ponderacion As Short, ByVal num_parciales_kardex As ArrayList, ByVal DT_Ponderacion As DataTable) As String
        ' In partial capture the grid was built with a "parcialN" column instead of
        ' "calificacion", so there is nowhere to write the average.
        If Not dgv_datos.Columns.Contains("calificacion") Then
            promedio = False
            Return "NO es posible calcular el PROMEDIO en la captura de parciales."
        End If
        ' Works on the form's dgv_datos, not on DT_Alumnos. The returned text is what callers show
        ' to the user.
        Return Promediar_Parciales(dgv_datos, DT_Parciales, parcialesxmateria, DT_Ponderacion, OBJ_COMUNES_CALIF, facultad, obj_tipo_examen)
    End Function

    ''' <summary>Whether the cycle asks for the payments of the capture (table 15).</summary>
    Private Function verificaCiclo() As Boolean
        ' Both checks read the form's ds_datos. The mode picks the final-capture or the
        ' partial-capture payment rule.
        If ordinario Then
            Return VerificaestaActivoPagosCapturaFinales(ds_datos)
        End If
        Return VerificaestaActivoPagosCapturaParciales(ds_datos)
    End Function

    ''' <summary>How many participants (DT_Alumnos) are not up to date with their payments (DT_Pagos).</summary>
    Private Function regresaMorosos(ByVal DT_Pagos As DataTable, ByVal DT_Alumnos As DataTable) As Short
        ' A student counts as up to date when any of their payment rows has pagos_al_corriente
        ' True. Students with no payment rows at all are counted as behind. For example, 3
        ' students, one with a True row, gives 2.
        Dim morosos As Short = 0
        For Each alumno As DataRow In DT_Alumnos.Rows
            Dim al_corriente As Boolean = False
            For Each pago As DataRow In DT_Pagos.Rows
                If CStr(pago("clave_unica")) = CStr(alumno("clave_unica")) AndAlso pago("pagos_al_corriente") = True Then
                    al_corriente = True
                End If
            Next
            If Not al_corriente Then
                morosos += 1
            End If
        Next
        Return morosos
    End Function
#End Region

#Region "Teclado"
    ''' <summary>
    ''' Enter and the arrows validate the cell being captured (ValidarDatos); a refused value is
    ''' cleared and the row stays. Otherwise the row moves with the key.
    ''' </summary>
    Private Function Codigo_ProcessCmdKey(ByRef dgv_datos As DataGridView, ByRef col_modificando As Short, ByRef ren_modificando As Short, ByVal obj_areas As AREAS, ByRef area_materia As Integer, ByRef iniciar_validacion As Boolean, ByVal msg As Message, ByVal keyData As Keys, ByRef obj_tipo_examen As Short, ByVal clave_ciclo_escolar As String, ByVal periodo As String, ByVal clave_materia As String, ByVal clave_grupo As String, ByVal rpe_profesor As String, ByVal captura_calificacion As String, ByVal lab_guardando As Label, ByRef modifico As Boolean, ByRef obj_tipo_validacion As TIPO_VALIDACION, ByRef departamento As Short, ByRef nivel_servicio_social As Short, ByVal nivel_materia As Short, ByVal DT_Ingles As DataTable, ByVal OBJ_COMUNES_CALIF As ComunesCalif.Comunes, ByVal facultad As String, ByVal esta_escrito_sd As Boolean, ByVal ordinario As Boolean, ByVal bandera_es_servicio_social As Boolean, ByRef invalidar As Boolean) As RET_VAL
        ' Receives ValidarDatos's ByRef answer for the cell.
        Dim habilitar_celda As Boolean = True

        ' INCORRECTO is returned without validating when validation is off, the grid is empty, or
        ' the grid is neither focused nor editing.
        If iniciar_validacion = False OrElse dgv_datos.RowCount = 0 OrElse (dgv_datos.Focused = False AndAlso dgv_datos.IsCurrentCellInEditMode = False) Then
            Return RET_VAL.INCORRECTO
        End If
        ' Any key other than Enter, Up and Down passes through as CORRECTO with no validation.
        If keyData <> Keys.Enter AndAlso keyData <> Keys.Up AndAlso keyData <> Keys.Down Then
            Return RET_VAL.CORRECTO
        End If
        ' The row the grid is really on: under Mono it confirms the edit without moving.
        If dgv_datos.CurrentCell IsNot Nothing Then ren_modificando = dgv_datos.CurrentCell.RowIndex
        ' A typed value that CellEndEdit refuses is cleared there, before ValidarDatos reads the cell.
        Dim tecleado As Boolean = dgv_datos.IsCurrentCellInEditMode AndAlso dgv_datos.EditingControl.Text.Trim <> ""
        ' A refusal comes either from ValidarDatos or from a typed value that ended up empty in
        ' the cell. Either way the cell is cleared and reselected, and INCORRECTO keeps the user
        ' on the same row. Plan and career come from the form fields.
        If ValidarDatos(iniciar_validacion, dgv_datos, obj_areas, area_materia, col_modificando, ren_modificando, obj_tipo_validacion, obj_tipo_examen, departamento, nivel_servicio_social, nivel_materia, clave_materia, habilitar_celda, DT_Ingles, OBJ_COMUNES_CALIF, facultad, esta_escrito_sd, ordinario, bandera_es_servicio_social, invalidar, plan, carrera) <> RET_VAL.CORRECTO _
        OrElse (tecleado AndAlso Convert.ToString(dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value) = "") Then
            Limpiar_Celda_ValorErroneo(dgv_datos, col_modificando, ren_modificando)
            Seleccionar_Celda_Tras_La_Tecla(dgv_datos, ren_modificando, col_modificando)
            Return RET_VAL.INCORRECTO
        End If
        ' Only a value that passed both checks lets the selection move with the pressed key.
        Mover_Renglon_Tras_La_Tecla(dgv_datos, ren_modificando, col_modificando, keyData)
        Return RET_VAL.CORRECTO
    End Function

    ''' <summary>0 disables capture and its buttons (e.g. when the weighting was removed); 1 enables them.</summary>
    Private Sub Deshabilita_Controles(ByVal habilitar As Short)
        ' Only 1 enables the buttons and only 0 locks the grid. Any other value, e.g. 2, leaves
        ' the grid editable with every button disabled.
        dgv_datos.ReadOnly = (habilitar = 0)
        b_guardar.Enabled = (habilitar = 1)
        b_calcular.Enabled = (habilitar = 1)
        b_CambiarPonderacion.Enabled = (habilitar = 1)
        bRecalcular.Enabled = (habilitar = 1)
    End Sub
#End Region

#Region "Eventos"
    ''' <summary>
    ''' Each grid handler below forwards its event, together with the form's capture state, to a
    ''' shared routine, so the validation behaviour lives in those routines.
    ''' </summary>
    Private Sub dgv_datos_CellEndEdit(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv_datos.CellEndEdit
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
        Codigo_CellValidating(iniciar_validacion, salirr, invalidar, e)
    End Sub
    Private Sub dgv_datos_CellMouseDown(sender As Object, e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgv_datos.CellMouseDown
        Codigo_CellMouseDown(e, ren_modificando)
    End Sub

    ''' <summary>
    ''' Since sorting is disabled, a header click only moves the current cell back to the cell being
    ''' captured, as long as validation is on and there are rows.
    ''' </summary>
    Private Sub dgv_datos_ColumnHeaderMouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgv_datos.ColumnHeaderMouseClick
        If iniciar_validacion = True AndAlso dgv_datos.Rows.Count > 0 Then
            dgv_datos.CurrentCell = dgv_datos.Rows(ren_modificando).Cells(col_modificando)
        End If
    End Sub

    Private Sub dgv_datos_DataError(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgv_datos.DataError
        ' Setting ThrowException to False keeps conversion errors in the bound String columns from
        ' raising an exception.
        e.ThrowException = False
    End Sub

    Private Sub bRecalcular_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bRecalcular.Click
        Dim base_datos_completa As Boolean
        ' Validation is switched off while the average writes into the grid and switched back on
        ' afterwards, even when a message comes back.
        iniciar_validacion = False
        ' Table 1 supplies the partials and table 0 the participants.
        Dim mensaje As String = Calcular_SD_Derecho_WIN(ds_datos.Tables(1), ds_datos.Tables(0), parcialesxmateria, DS_Ponderaciones, base_datos_completa, False, OBJ_COMUNES_CALIF, False)
        iniciar_validacion = True
        If mensaje <> "" Then
            MessageBox.Show(mensaje, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        ' Saving is enabled and the form marked modified even when some students were reported as
        ' incomplete.
        b_guardar.Enabled = True
        modifico = True
    End Sub

    ''' <summary>
    ''' Corrects the weighting: averaging the partials again (9) recalculates the ordinary grade;
    ''' capturing the ordinary exam (10) opens its column.
    ''' </summary>
    Private Sub b_CambiarPonderacion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_CambiarPonderacion.Click
        ' The dialog's answer is compared with TIPOSEXAMEN_MEDICINA values. Any other answer
        ' leaves the grid as it was.
        Dim opcion As Short = New FCorregir(FCorregir.PONDERACION.CAPTURAR_PROM).Mostrar_Dlg_FCorregir()
        If opcion = TIPOSEXAMEN_MEDICINA.PROM_PARCIAL Then
            ' In partial capture Calcular_Promedio_Ordinario returns an empty string without
            ' computing.
            Dim mensaje As String = Calcular_Promedio_Ordinario(ds_datos.Tables(1), ds_datos.Tables(0), parcialesxmateria, ordinario, facultad, obj_tipo_examen, lclave_materia_kardex_ponderacion, plan, carrera)
            If mensaje <> "" Then
                MessageBox.Show(mensaje, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            ' The recalculated column is locked so the averaged grades are not typed over.
            ' Choosing the ordinary exam instead unlocks it.
            dgv_datos.Columns(col_modificando).ReadOnly = True
        ElseIf opcion = TIPOSEXAMEN_MEDICINA.PARCIAL_ORDINARIO Then
            dgv_datos.Columns(col_modificando).ReadOnly = False
            dgv_datos.Focus()
        End If
    End Sub

    ''' <summary>Shows the student's published partial grades (the partials' table) one per line.</summary>
    Private Sub b_ver_parciales_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_ver_parciales.Click
        Dim parciales As String = ""
        ' The student is the one in row ren_modificando, the row being captured.
        Dim clave_unica As String = CStr(dgv_datos.Rows(ren_modificando).Cells("clave_unica").Value)
        For Each parcial As DataRow In ds_datos.Tables(1).Rows
            ' Only type-8 exam rows, the partials, are listed.
            If CStr(parcial("clave_unica")) = clave_unica AndAlso parcial("clave_tipo_examen") = 8 Then
                parciales = parciales & "Parcial " & parcial("numero_parcial") & ": " & parcial("calificacion") & vbCrLf
            End If
        Next
        ' An empty list is replaced by a fixed message instead of an empty box.
        MessageBox.Show(IIf(parciales = "", "El alumno no tiene parciales.", parciales), "PARCIALES " & clave_unica, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub chb_no_acta_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chb_no_acta.Click
        ' The acta text box is visible exactly while the checkbox is checked, and gets focus when
        ' shown.
        tb_no_acta.Visible = chb_no_acta.Checked
        If chb_no_acta.Checked Then
            tb_no_acta.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Each button's MouseMove inverts its colours and MouseLeave restores them. The pairs below
    ''' follow the same pattern, each with its own colour.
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
    ''' bRecalcular and b_CambiarPonderacion share orange, so both read as the same kind of action.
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
