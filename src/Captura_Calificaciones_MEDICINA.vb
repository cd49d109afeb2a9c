''' <summary>Types of the weighted (medicine) capture.</summary>
Module Captura_Calificaciones_MEDICINA

    ''' <summary>
    ''' Kind of grade, kept as its Integer value: 0 for NUMERICA and 1 for LETRA.
    ''' </summary>
    Public Enum TIPOCALIFACION As Integer
        NUMERICA = 0
        LETRA = 1
    End Enum

    'constantes con los numeros de columnas del dgv
    Enum COLUMNAS As Integer
        'modifique estas columnas para las faltas
        ORD = 9
        ''' <summary>
        ''' EXTR, TIT and REG continue after ORD at 10, 11 and 12. These values coincide with FP4
        ''' through P5 below. VB enums allow members that share a value, and such members compare
        ''' equal.
        ''' </summary>
        EXTR = 10
        TIT = 11
        REG = 12
        'nuevas columnas
        FP1 = 3
        ''' <summary>
        ''' Partial n occupies columns 2n+1 and 2n+2 (FP1 = 3, P1 = 4, up to FP6 = 13, P6 = 14). The
        ''' table from Crea_Columnas_DataTablexCodigo puts parcial n and faltas n in those same
        ''' positions, after the three identity columns 0 to 2.
        ''' </summary>
        P1 = 4
        FP2 = 5
        P2 = 6
        FP3 = 7
        P3 = 8
        FP4 = 9
        P4 = 10
        FP5 = 11
        P5 = 12
        FP6 = 13
        P6 = 14
    End Enum

    'VERIFICAR SI LA MATERIA TIENE SOLO UN EXAMEN
    Public Function verificaSiEs1ExamenMa(DT_materias1examen As DataTable, clave_materia As String) As Boolean
        ' Counts the rows of DT_materias1examen whose clave_materia equals the given key. The
        ' result is True only when exactly one row matches. A Nothing key, a Nothing or empty
        ' table, a key that is absent and a key listed twice all give False.
        Dim x As Short = 0

        If (clave_materia IsNot Nothing) Then
            If DT_materias1examen IsNot Nothing AndAlso DT_materias1examen.Rows.Count > 0 Then
                For x_i As Integer = 0 To DT_materias1examen.Rows.Count() - 1
                    If clave_materia.ToString() = DT_materias1examen.Rows(x_i)("clave_materia") Then
                        x = x + 1
                    End If
                Next
            End If
        End If


        If (x = 1) Then
            Return True
        Else
            Return False

        End If

    End Function

#Region "SoporteCambiarCalificacion"

    ''' <summary>
    ''' Resultado de laboratorio
    ''' </summary>
    Public Class ResultadoLaboratorio

        Public Property Resultado As String
        ''' <summary>
        ''' Stays Nothing unless VerificarMateriaYLaboratorio finds a laboratory row, in which case
        ''' Resultado is "materia" and this holds that row's clave_laboratorio.
        ''' </summary>
        Public Property ClaveLaboratorio As Integer?

    End Class

    ''' <summary>
    ''' Promedio parciales antes de modificar el examen
    ''' </summary>
    Public Class PromedioParcialAntesModificar

        'Se suele decir que las propiedades son 
        'un ejemplo de encapsulamiento
        Public Property ClaveUnica As String
        Public Property Calificacion As String

        'Constructor
        Public Sub New(ByVal claveUnica As String, ByVal calificacion As String)
            Me.ClaveUnica = claveUnica
            Me.Calificacion = calificacion
        End Sub

        'Sobre escribimos el metodo ToString
        Public Overrides Function ToString() As String
            ' Example: ClaveUnica "123" and Calificacion "08.5" give "ClaveUnica: 123,
            ' Calificacion: 08.5".
            Return String.Format("ClaveUnica: {0}, Calificacion: {1}", ClaveUnica, Calificacion)
        End Function

    End Class

    ''' <summary>
    ''' Para obtener promedio final excluyente y final de excluyente
    ''' </summary>
    Public Class CalificacionParcial
        Public Property Calificacion As String
        ''' <summary>
        ''' Inserta_lPonderacion_DataGridCYBEFEN tests this against 9 and 10. Those are the
        ''' numero_parcial values under which Codigo_Guardar stores the partial average and the
        ''' ordinary exam, so in the ordinario stage it holds a stage, not a partial index.
        ''' </summary>
        Public Property NumeroParcial As Integer

        Public Sub New(ByVal calificacion As String, ByVal numeroParcial As Integer)
            Me.Calificacion = calificacion
            Me.NumeroParcial = numeroParcial
        End Sub
    End Class

#End Region

    ''' <summary>
    ''' Only the first row's parcialesxmateria is read. On a Nothing or empty table the ByRef value
    ''' keeps what the caller passed and False is returned.
    ''' </summary>
    Public Function Regresa_NumeroExamenesxParcial(ByVal DT As DataTable, ByRef parcialesxmateria As Short) As Boolean
        'Aqui se obtiene el numero de examnes en el parcial
        If DT IsNot Nothing AndAlso DT.Rows.Count > 0 Then
            parcialesxmateria = DT.Rows(0)("parcialesxmateria")
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Maps the three named weighting cases to display text, keeping their leading and trailing
    ''' spaces. Any other value gives "¿?".
    ''' </summary>
    Public Function Regresa_Cadena_Caso_Ponderacion(ByVal obj_caso_ponderacion As ComunesCalif.Comunes.CASOS_PONDERACION) As String
        Select obj_caso_ponderacion
            Case Comunes.CASOS_PONDERACION.USAR_PONDERACION_SIMPLE_PARCIALES
                Return " USAR PONDERACION DE PARCIALES"
            Case Comunes.CASOS_PONDERACION.CAPTURA_PROMEDIO_PARCIAL
                Return " CAPTURA PROMEDIO PARCIAL "
            Case Comunes.CASOS_PONDERACION.CAPTURA_EXAMEN_ORDINARIO
                Return " CAPTURA EXAMEM ORDINARIO "
            Case Else
                Return "¿?"
        End Select
    End Function

    ''' <summary>
    ''' Scans every row and assigns no_clases_p1 from each row whose numero_parcial equals
    ''' obj_tipo_examen, so with duplicate rows the last match wins. A DBNull numero_clases gives 0.
    ''' With no match or an empty table, the ByRef value keeps what the caller passed.
    ''' </summary>
    Public Sub Regresa_No_Clases_Parciales(ByVal DT_NoClases As DataTable, ByRef no_clases_p1 As Short, ByVal obj_tipo_examen As Short)
        If Not DT_NoClases Is Nothing AndAlso DT_NoClases.Rows.Count > 0 Then
            For i As Short = 0 To DT_NoClases.Rows.Count - 1 Step 1
                ' DBNull and Nothing are ruled out before the comparison, so only rows with a real
                ' partial number are compared against obj_tipo_examen.
                If Not DT_NoClases.Rows(i).Item("numero_parcial") Is DBNull.Value Then
                    If Not DT_NoClases.Rows(i).Item("numero_parcial") Is Nothing Then
                        If DT_NoClases.Rows(i).Item("numero_parcial") = obj_tipo_examen Then
                            no_clases_p1 = IIf(DT_NoClases.Rows(i).Item("numero_clases") Is DBNull.Value, 0, DT_NoClases.Rows(i).Item("numero_clases"))
                        End If
                    End If
                End If
            Next
        Else
            'No hay no. de clases impartidas capturadas para el parcial.
        End If
    End Sub

    ''' <summary>
    ''' Clears the rejected value and refreshes the editing control so it shows the empty text. It
    ''' then puts the current cell back on that cell so the value is retyped in place.
    ''' </summary>
    Public Sub Limpiar_Celda_ValorErroneo(ByRef dgv_datos As DataGridView, ByVal col_modificando As Short, ByVal ren_modificando As Short)
        dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value() = ""
        dgv_datos.RefreshEdit()
        dgv_datos.CurrentCell = dgv_datos.Rows(ren_modificando).Cells(col_modificando)
    End Sub

    Public Sub ValidarRenglon_Faltas_o_Parciales(ByRef obj_tipo_examen As Comunes.TIPOSEXAMEN_MEDICINA, ByRef dgv_datos As DataGridView, ByRef ren_modificando As Short, ByRef col_modificando As Short, ByRef obj_tipo_validacion As Comunes.TIPO_VALIDACION, ByRef iniciar_validacion As Boolean, ByVal tecla As String, ByVal habilitar_celda As Boolean, ByVal ordinario As Boolean)
        ' Moves capture between the two columns of one partial. It locks the column being left,
        ' unlocks the other one and switches obj_tipo_validacion to match. The ordinario capture
        ' has no absences column, so nothing moves there.
        If Not ordinario Then
            ' Even column (absences): only the DOWN key moves back to the grade column at col - 1,
            ' starting at row 0. Example: column 4 goes to column 3 and the validation becomes
            ' PARCIALES.
            If col_modificando Mod 2 = 0 Then
                If tecla = "DOWN" Then
                    iniciar_validacion = False
                    dgv_datos.Columns(col_modificando).ReadOnly = True
                    ren_modificando = 0
                    col_modificando = col_modificando - 1
                    dgv_datos.Columns(col_modificando).ReadOnly = False
                    dgv_datos.RefreshEdit()
                    obj_tipo_validacion = Comunes.TIPO_VALIDACION.PARCIALES
                End If
            Else
                ' Odd column (grade): capture always moves right to the absences column. Example:
                ' column 5 goes to column 6. iniciar_validacion is cleared so the cell move itself
                ' is not validated.
                iniciar_validacion = False
                dgv_datos.Columns(col_modificando).ReadOnly = True
                ' Arriving with UP starts at the last row; any other key starts at row 0.
                If tecla = "UP" Then
                    ren_modificando = dgv_datos.Rows.Count - 1
                Else
                    ren_modificando = 0
                End If
                col_modificando = col_modificando + 1
                dgv_datos.Columns(col_modificando).ReadOnly = False
                dgv_datos.RefreshEdit()
                obj_tipo_validacion = Comunes.TIPO_VALIDACION.FALTAS
            End If
        End If
    End Sub

    Public Sub Habilita_Controles_Parciales(ByVal ordinario As Boolean, ByVal chb_no_faltas As CheckBox, ByVal gb_no_clases As GroupBox)
        ' For a partial capture, enables the no-absences check box and the classes group. For the
        ' ordinario capture, hides the classes group and leaves the check box as it was. Refresh
        ' repaints at once instead of waiting for the message loop.
        If Not ordinario Then
            chb_no_faltas.Enabled = True
            chb_no_faltas.Refresh()
            gb_no_clases.Enabled = True
        Else
            gb_no_clases.Visible = False
            gb_no_clases.Refresh()
        End If
    End Sub

    Public Sub Mostrar_Diagolo_NumeroParciales(ByVal parcialesxmateria As Short, ByRef mostrar_dialgo As Boolean, ByRef no_clases_impartidas As Short, ByVal ordinario As Boolean, ByVal lab_no_clases As Label, ByVal tb_no_clases As TextBox, ByVal chb_no_faltas As CheckBox, ByVal obj_tipo_examen As Short, ByVal no_clases_p1 As Short)

        ' The label names the partial under capture, e.g. obj_tipo_examen 3 gives "Parcial 3".
        ' Each Refresh repaints the control immediately.
        lab_no_clases.Text = "Parcial " & obj_tipo_examen.ToString
        'reasignar el numeor de la clase impartidas
        lab_no_clases.Visible = True
        lab_no_clases.Refresh()
        tb_no_clases.Visible = True
        tb_no_clases.Refresh()
        chb_no_faltas.Visible = True
        chb_no_faltas.Refresh()
        ' A nonzero count, such as one from Regresa_No_Clases_Parciales, means classes were
        ' already recorded for the partial. mostrar_dialgo is then cleared and the count is
        ' copied. With 0, both ByRef values stay as passed.
        If no_clases_p1 <> 0 Then
            mostrar_dialgo = False
            no_clases_impartidas = no_clases_p1
        End If

    End Sub

    ''' <summary>
    ''' In the weighted grid the partials hold the grade in the odd column and the absences in the
    ''' even one (COLUMNAS.FP1 = 3, P1 = 4); the ordinario capture has no absences.
    ''' </summary>
    Public Function Es_Faltas(ByVal col_modificando As Short, ByVal ordinario As Boolean) As Boolean
        ' Example: column 4 with ordinario False gives True (absences of partial 1) and column 3
        ' gives False. With ordinario True, every column gives False.
        Return Not ordinario AndAlso col_modificando Mod 2 = 0
    End Function

    ''' <summary>A weighted grade as the grid shows it: two digits and one decimal, e.g. 7.5 gives "07.5".</summary>
    Public Function FormatearNumero(ByVal numero As Double) As String
        ' The custom format pads to two integer digits and keeps one decimal. The invariant
        ' culture keeps the separator a period, e.g. 10 gives "10.0" and 8.333 gives "08.3".
        Return numero.ToString("00.0", Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Checks the value typed in the cell under capture: an absences column (FALTAS) takes a whole
    ''' number, a grade column SD, NP or a number from 0 to 10. An empty cell is left for later.
    ''' </summary>
    Public Function ValidarDatos(ByVal iniciar_validacion As Boolean, ByRef dgv_datos As DataGridView, ByVal obj_areas As AREAS, ByRef area_materia As Integer, ByRef col_modificando As Short, ByRef ren_modificando As Short, ByRef obj_tipo_validacion As Comunes.TIPO_VALIDACION, ByVal obj_tipo_examen As Comunes.TIPOSEXAMEN_MEDICINA, ByRef departamento As Short, ByRef nivel_servicio_social As Short, ByVal nivel_materia As Short, ByVal clave_materia As String, ByRef habilitar_celda As Boolean, ByVal DT_Ingles As DataTable) As RET_VAL
        ' While the grid is not in a validating state, every value passes.
        If Not iniciar_validacion Then Return RET_VAL.CORRECTO
        ' Commits the pending edit first, so Value holds what was just typed rather than the
        ' cell's previous value.
        If dgv_datos.IsCurrentCellInEditMode Then dgv_datos.CommitEdit(DataGridViewDataErrorContexts.Commit)
        ' Convert.ToString turns Nothing and DBNull into "", so an untouched cell counts as empty.
        ' Upper-casing lets "sd" and "np" match.
        Dim valor As String = Convert.ToString(dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value).Trim().ToUpper()
        If valor = "" Then Return RET_VAL.CORRECTO
        If obj_tipo_validacion = Comunes.TIPO_VALIDACION.FALTAS Then
            ' Only digits pass for absences: "3" is accepted, while "3.5", "-1" or "SD" fall
            ' through to INCORRECTO.
            If valor.All(Function(c) Char.IsDigit(c)) Then Return RET_VAL.CORRECTO
        ElseIf valor = "SD" OrElse valor = "NP" Then
            ' Writes the upper-cased text back, so "sd" is stored as "SD", the exact text
            ' Bloquear_Celdas looks for.
            dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value = valor
            dgv_datos.RefreshEdit()
            Return RET_VAL.CORRECTO
        ElseIf IsNumeric(valor) AndAlso Val(valor) >= 0 AndAlso Val(valor) <= 10 Then
            Return RET_VAL.CORRECTO
        End If
        Return RET_VAL.INCORRECTO
    End Function

    ''' <summary>
    ''' The table behind the weighted grid: numero, clave_unica, nombre_alumno, grade and absences of
    ''' each partial (COLUMNAS.FP1 = 3), then from parcialesxmateria * 2 + 3 promedio_parcial,
    ''' parcial_ordinario and ordinario, each followed by its reg_adm column, then extraordinario,
    ''' parcial_extraordinario, titulo and the student's career, plan and generation.
    ''' </summary>
    Public Function Crea_Columnas_DataTablexCodigo(ByVal parcialesxmateria As Short) As DataTable
        Dim dt As New DataTable("Datos")
        ' numero is the only Short column. Every grade and absence column is String, so texts like
        ' "SD" fit next to numbers.
        dt.Columns.Add("numero", GetType(Short))
        dt.Columns.Add("clave_unica", GetType(String))
        dt.Columns.Add("nombre_alumno", GetType(String))
        ' Example: with parcialesxmateria 2 the partials take columns 3 to 6 (parcial1, faltas1,
        ' parcial2, faltas2).
        For i As Short = 1 To parcialesxmateria
            dt.Columns.Add("parcial" & i, GetType(String))
            dt.Columns.Add("faltas" & i, GetType(String))
        Next
        ' With two partials, promedio_parcial lands at 7 (2 * 2 + 3), parcial_ordinario at 9 and
        ' ordinario at 11. Each stage's reg_adm column sits at +1, which is where the capture
        ' methods write the type. These match the offsets of Regresa_ColumnaxTipoExamen_Inicial.
        For Each nombre As String In New String() {"promedio_parcial", "reg_adm_promedio_parcial", "parcial_ordinario", "reg_adm_parcial_ordinario", "ordinario", "reg_adm_ordinario", "extraordinario", "parcial_extraordinario", "titulo", "cve_carrera", "cve_plan_estudios", "generacion"}
            dt.Columns.Add(nombre, GetType(String))
        Next
        Return dt
    End Function

    ''' <summary>Headers of the weighted grid; every column starts read-only, and the career, plan and generation stay hidden.</summary>
    Public Function Prepara_Columnas_DataGridView(ByVal dgv_datos As DataGridView, ByVal parcialesxmateria As Short) As DataGridView
        ' Headers are found by column name, so the grid's columns must carry the table's names.
        ' Names absent from this dictionary (cve_carrera, cve_plan_estudios, generacion) are
        ' hidden.
        Dim encabezados As New Dictionary(Of String, String) From {{"numero", "Num."}, {"clave_unica", "Clave Única"}, {"nombre_alumno", "Nombre de Alumno"}, {"promedio_parcial", "Prom. Parcial"}, {"parcial_ordinario", "Parcial Ordinario"}, {"ordinario", "Ordinario"}, {"extraordinario", "Extra"}, {"parcial_extraordinario", "Parc. Extra"}, {"titulo", "Título"}}
        For i As Short = 1 To parcialesxmateria
            ' Partial n is headed "Pn" and its absences "Fn", e.g. "P2" and "F2".
            encabezados.Add("parcial" & i, "P" & i)
            encabezados.Add("faltas" & i, "F" & i)
        Next
        For Each columna As DataGridViewColumn In dgv_datos.Columns
            ' Unsortable columns keep the rows in the order Inserta_Renglones_DataTablexCodigo
            ' added them.
            columna.SortMode = DataGridViewColumnSortMode.NotSortable
            ' Everything starts locked; ValidarRenglon_Faltas_o_Parciales later unlocks one column
            ' at a time.
            columna.ReadOnly = True
            ' Tested before the dictionary, so every reg_adm_ column shares the header "R.A.".
            If columna.Name.StartsWith("reg_adm_") Then
                columna.HeaderText = "R.A."
            ElseIf encabezados.ContainsKey(columna.Name) Then
                columna.HeaderText = encabezados(columna.Name)
            Else
                columna.Visible = False
            End If
        Next
        Return dgv_datos
    End Function

    ''' <summary>
    ''' Adds one student of Consulta_Capturas_BD (table 0) to the grid's table with the grades
    ''' already published: partials and the stages 9, 10 and 11 from table 1; ordinario,
    ''' extraordinario and titulo of the subject from the kardex (table 3). Sets the existe_* flags
    ''' of the stages found, existen_calificaciones when the exam under capture has grades (or the
    ''' ordinario stands in the kardex, where the capture opens), and the ordinario's acta number
    ''' and date.
    ''' </summary>
    Public Function Inserta_Renglones_DataTablexCodigo(ByVal obj_participantes As DataRow, ByVal DT_gridview As DataTable, ByVal indice As Short, ByVal DS_Datos As DataSet, ByVal obj_tipo_examen As Comunes.TIPOSEXAMEN_MEDICINA, ByRef existen_calificaciones As Boolean, ByRef no_acta As String, ByRef fecha_acta As String, ByVal facultad As String, ByVal parcialesxmateria As Short, ByVal ordinario As Boolean, ByRef existe_parcial_ordinario As Boolean, ByRef existe_promedio_parcial As Boolean, ByRef existe_ordinario As Boolean, ByRef existe_parciales As Boolean, ByRef existe_parcial_extraordinario As Boolean) As DataTable
        Dim OBJ_COMUNES_CALIF As New Comunes
        ' The new row is filled completely and only added to the table at the end.
        Dim renglon As DataRow = DT_gridview.NewRow()
        Dim clave_unica As String = Convert.ToString(obj_participantes("clave_unica"))
        ' indice is zero-based, so the first student shows as 1.
        renglon("numero") = indice + 1
        renglon("clave_unica") = clave_unica
        renglon("nombre_alumno") = obj_participantes("alumno")
        renglon("cve_carrera") = obj_participantes("cve_carrera")
        renglon("cve_plan_estudios") = obj_participantes("cve_plan_estudios")
        renglon("generacion") = obj_participantes("generacion")

        ' Table 1 is scanned in full for each student, skipping other students' rows. The work
        ' grows with students times grade rows.
        For Each calif As DataRow In DS_Datos.Tables(1).Rows
            If Convert.ToString(calif("clave_unica")) <> clave_unica Then Continue For
            Dim parcial As Short = calif("numero_parcial")
            Select Case CInt(calif("clave_tipo_examen"))
                ' Type 8 rows are partial grades. A partial number above parcialesxmateria has no
                ' column and is dropped, e.g. partial 4 when the subject has 3.
                Case 8
                    If parcial <= parcialesxmateria Then
                        renglon("parcial" & parcial) = calif("calificacion")
                        renglon("faltas" & parcial) = calif("faltas")
                        existe_parciales = True
                        ' In a partial capture obj_tipo_examen holds the partial number. Finding
                        ' that partial's grade marks the capture as already graded.
                        If Not ordinario AndAlso parcial = obj_tipo_examen Then existen_calificaciones = True
                    End If
                Case Comunes.TIPOSEXAMEN_MEDICINA.PROM_PARCIAL
                    renglon("promedio_parcial") = calif("calificacion")
                    ' The reg_adm column gets the text Comunes derives from id_modalidad_sd.
                    renglon("reg_adm_promedio_parcial") = OBJ_COMUNES_CALIF.Regresa_CadenaTipoSD(calif("id_modalidad_sd"))
                    existe_promedio_parcial = True
                Case Comunes.TIPOSEXAMEN_MEDICINA.PARC_ORD
                    renglon("parcial_ordinario") = calif("calificacion")
                    renglon("reg_adm_parcial_ordinario") = OBJ_COMUNES_CALIF.Regresa_CadenaTipoSD(calif("id_modalidad_sd"))
                    existe_parcial_ordinario = True
                Case Comunes.TIPOSEXAMEN_MEDICINA.MEDICINA_EXTRAORDINARIO_PARCIAL_ALUMNO
                    renglon("parcial_extraordinario") = calif("calificacion")
                    existe_parcial_extraordinario = True
            End Select
        Next

        For Each kardex As DataRow In DS_Datos.Tables(3).Rows
            ' Kardex rows must match both the student and the student's subject.
            If Convert.ToString(kardex("clave_unica")) <> clave_unica OrElse Convert.ToString(kardex("clave_materia")) <> Convert.ToString(obj_participantes("clave_materia")) Then Continue For
            Select Case CInt(kardex("clave_tipo_examen"))
                Case Comunes.TIPOSEXAMEN_MEDICINA.MEDICINA_ORDINARIO
                    renglon("ordinario") = kardex("calificacion")
                    ' The ordinario's type is derived from the grade text itself, not from a
                    ' stored modality.
                    renglon("reg_adm_ordinario") = OBJ_COMUNES_CALIF.Regresa_TipoSDxCalificacion(Convert.ToString(kardex("calificacion")), Nothing)
                    ' no_acta and fecha_acta are ByRef and overwritten by each match. Across the
                    ' group's calls, the last student with an ordinario leaves its acta.
                    no_acta = Convert.ToString(kardex("numero_acta"))
                    fecha_acta = Convert.ToString(kardex("fecha_acta"))
                    existe_ordinario = True
                Case Comunes.TIPOSEXAMEN_MEDICINA.MEDICINA_EXTRAORDINARIO
                    renglon("extraordinario") = kardex("calificacion")
                Case Comunes.TIPOSEXAMEN_MEDICINA.MEDICINA_TITULO
                    renglon("titulo") = kardex("calificacion")
            End Select
        Next

        ' The existe_* flags are only set here, never cleared. When the caller reuses them for
        ' every student, they accumulate over the group, and this test sees the group's state so
        ' far.
        If ordinario AndAlso (existe_ordinario OrElse (obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.PROM_PARCIAL AndAlso existe_promedio_parcial) OrElse (obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.PARC_ORD AndAlso existe_parcial_ordinario)) Then
            existen_calificaciones = True
        End If
        ' Returns the same table it received, now holding one more row.
        DT_gridview.Rows.Add(renglon)
        Return DT_gridview
    End Function

    ''' <summary>
    ''' The grid column open for capture when the screen starts, -1 if there is none. A partial
    ''' capture opens the partial's grade (type n gives n * 2 + 1). The ordinario capture goes stage
    ''' by stage: the partial average (parcialesxmateria * 2 + 3) until it is published, then the
    ''' ordinary exam (+ 2), then the weighted ordinario (+ 4); obj_tipo_examen becomes that stage.
    ''' Once the ordinario stands, b_corregir is shown to correct it.
    ''' </summary>
    Public Function Regresa_ColumnaxTipoExamen_Inicial(ByVal parcialesxmateria As Short, ByRef obj_tipo_examen As Short, ByVal ordinario As Boolean, ByRef ocultar_columnas As Boolean, ByVal existe_parcial_ordinario As Boolean, ByVal existe_promedio_parcial As Boolean, ByVal existe_ordinario As Boolean, ByVal existe_parcial_extraordinario As Boolean, ByRef obj_caso_ponderacion As Comunes.CASOS_PONDERACION, ByVal b_corregir As Button) As Short
        ' Example with parcialesxmateria 3: columna_promedio is 9. Partial 2 opens column 5. The
        ' ordinario opens 9 with nothing published, 11 once the average exists, and 13 once it can
        ' be weighted.
        Dim columna_promedio As Short = parcialesxmateria * 2 + 3
        ' The columns are flagged to be hidden only in a partial capture.
        ocultar_columnas = Not ordinario
        If Not ordinario Then
            ' A partial number outside 1 to parcialesxmateria, e.g. 0 or 4 with three partials,
            ' gives -1.
            If obj_tipo_examen < 1 OrElse obj_tipo_examen > parcialesxmateria Then Return -1
            Return obj_tipo_examen * 2 + 1
        ElseIf existe_ordinario OrElse (existe_promedio_parcial AndAlso existe_parcial_ordinario) Then
            obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.ORD
            ' The button is also hidden when the ordinario is not yet in the kardex.
            b_corregir.Visible = existe_ordinario
            Return columna_promedio + 4
        ElseIf existe_promedio_parcial Then
            obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.PARC_ORD
            Return columna_promedio + 2
        Else
            obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.PROM_PARCIAL
            Return columna_promedio
        End If
    End Function

    ''' <summary>
    ''' Gathers each student's grades that the weighting averages into DS_CalificacionesAlumnos
    ''' (clave_unica, calificacion, numero_parcial), as Inserta_lPonderacion_DataGridCYBEFEN reads
    ''' them: the published partials for the partial average, the partial average (9) and the
    ''' ordinary exam (10) for the ordinario. Given the grid, the partial average of each student
    ''' whose partials are all numbers goes into its column col_modificando, and its type next to
    ''' it: weighted by the group's weighting per partial (table 0 of Consulta_PonderacionesxParcial)
    ''' where one is registered, else the plain mean (7, 8 and 9 give 08.0). Returns the students
    ''' still missing one of them, or "".
    ''' </summary>
    Public Function Calcular_Promedio_Parcial_o_Parcial_Ordinario_MEDICINA(ByVal DT_Parciales As DataTable, ByVal DT_Alumnos As DataTable, ByVal parcialesxmateria As Short, ByVal ordinario As Boolean, ByVal facultad As String, ByVal obj_tipo_examen As Comunes.TIPOSEXAMEN_MEDICINA, ByVal bandera1 As Boolean, ByVal bandera2 As Boolean, ByVal existe_ordinario As Boolean, ByVal col_modificando As Short, ByVal bandera3 As Boolean, ByRef lPonderaciones_Grupos_Anteriores As ArrayList, ByRef DS_CalificacionesAlumnos As DataSet, Optional ByVal dgv_datos As DataGridView = Nothing, Optional ByVal DS_Ponderaciones As DataSet = Nothing) As String
        ' de_parciales selects the stage. The partial average gathers type 8 grades and expects
        ' parcialesxmateria of them. Any other stage gathers types 9 and 10 and expects two.
        Dim de_parciales As Boolean = (obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.PROM_PARCIAL)
        ' These are the three columns Inserta_lPonderacion_DataGridCYBEFEN reads back by name.
        Dim DT As New DataTable
        DT.Columns.Add("clave_unica", GetType(String))
        DT.Columns.Add("calificacion", GetType(String))
        DT.Columns.Add("numero_parcial", GetType(Integer))
        Dim faltantes As String = ""
        For Each alumno As DataRow In DT_Alumnos.Rows
            Dim encontradas As Short = 0
            Dim numericas As Short = 0
            Dim suma As Double = 0
            Dim pesos As Double = 0
            For Each calif As DataRow In DT_Parciales.Rows
                Dim tipo As Integer = calif("clave_tipo_examen")
                If Convert.ToString(calif("clave_unica")) = Convert.ToString(alumno("clave_unica")) AndAlso If(de_parciales, tipo = 8, tipo = 9 OrElse tipo = 10) Then
                    ' Every matching grade is copied, SD and NP included, so the weighting can
                    ' react to them.
                    DT.Rows.Add(alumno("clave_unica"), calif("calificacion"), calif("numero_parcial"))
                    encontradas += 1
                    ' Only numeric grades enter the weighted sum. Example: weights 30, 30 and 40
                    ' with grades 7, 8 and 9 give (210 + 240 + 360) / 100 = 8.1, written "08.1".
                    If IsNumeric(calif("calificacion")) Then
                        Dim peso As Double = Peso_Parcial(DS_Ponderaciones, calif("numero_parcial"))
                        suma += peso * CDbl(calif("calificacion"))
                        pesos += peso
                        numericas += 1
                    End If
                End If
            Next
            ' The count includes every matching row. A student short of the expected number, e.g.
            ' 2 partials of 3, is listed by name and gets no average.
            If encontradas < If(de_parciales, parcialesxmateria, 2) Then
                faltantes &= vbCrLf & Convert.ToString(alumno("alumno"))
            ElseIf de_parciales AndAlso dgv_datos IsNot Nothing AndAlso numericas = encontradas AndAlso pesos > 0 Then
                For Each renglon As DataGridViewRow In dgv_datos.Rows
                    If Convert.ToString(renglon.Cells("clave_unica").Value) = Convert.ToString(alumno("clave_unica")) Then
                        renglon.Cells(col_modificando).Value = FormatearNumero(suma / pesos)
                        ' The type column next to the average is derived from the same formatted
                        ' text.
                        renglon.Cells(col_modificando + 1).Value = New Comunes().Regresa_TipoSDxCalificacion(FormatearNumero(suma / pesos), Nothing)
                    End If
                Next
            End If
        Next
        ' Replaced on every call, even when students are missing, so it holds exactly this run's
        ' grades.
        DS_CalificacionesAlumnos = New DataSet
        DS_CalificacionesAlumnos.Tables.Add(DT)
        ' An empty string means every student had all the grades needed.
        If faltantes = "" Then Return ""
        Return "Faltan calificaciones para calcular el promedio de:" & faltantes
    End Function

    ''' <summary>
    ''' Weight of a partial in the group's weighting (numero_parcial, ponderacion, es_fraccion): the
    ''' percentage, or 1/ponderacion for a fraction; 1 where none is registered (a row of zeros).
    ''' </summary>
    Private Function Peso_Parcial(ByVal DS_Ponderaciones As DataSet, ByVal numero_parcial As Integer) As Double
        If DS_Ponderaciones IsNot Nothing Then
            For Each ponderacion As DataRow In DS_Ponderaciones.Tables(0).Rows
                ' The first matching row wins. Rows with ponderacion 0 are skipped, so a group
                ' without a registered weighting falls through to 1, giving the plain mean.
                If ponderacion("numero_parcial") = numero_parcial AndAlso ponderacion("ponderacion") > 0 Then
                    ' Example: ponderacion 40 gives 40, and ponderacion 4 with es_fraccion 1 gives
                    ' 0.25. The caller divides by the sum of the weights, so only ratios matter:
                    ' 50/50 and 1/2 with 1/2 give the same average.
                    Return If(ponderacion("es_fraccion") = 1, 1 / ponderacion("ponderacion"), ponderacion("ponderacion"))
                End If
            Next
        End If
        Return 1
    End Function

    ''' <summary>Locks the cells of the capture column that already hold SD; regresa tells whether any was locked.</summary>
    Public Function Bloquear_Celdas(ByVal dgv_datos As DataGridView, ByVal obj_tipo_examen As Comunes.TIPOSEXAMEN_MEDICINA, ByVal col_modificando As Short, ByVal facultad As String, ByVal existe_parcial_ordinario As Boolean, ByVal existe_promedio_parcial As Boolean, ByVal existe_ordinario As Boolean, ByVal bandera As Boolean, ByVal ordinario As Boolean, ByVal obj_caso_ponderacion As Comunes.CASOS_PONDERACION, ByRef regresa As Boolean) As DataGridView
        For Each renglon As DataGridViewRow In dgv_datos.Rows
            ' The trimmed text is compared exactly, so only upper-case "SD" locks a cell.
            ' ValidarDatos stores it that way. regresa is only ever set to True here, so it keeps
            ' the caller's value when nothing is locked.
            If Convert.ToString(renglon.Cells(col_modificando).Value).Trim() = "SD" Then
                renglon.Cells(col_modificando).ReadOnly = True
                regresa = True
            End If
        Next
        Return dgv_datos
    End Function

    ''' <summary>
    ''' Resultado "materia" with the laboratory's key when the subject has a laboratory in the
    ''' career's plan (procedure Consulta_MateriaLaboratorio), "" when it has none or on error.
    ''' </summary>
    Public Function VerificarMateriaYLaboratorio(ByVal clave_materia As String, ByVal carrera As String, ByVal plan As Short) As ResultadoLaboratorio
        ' Resultado starts as "", so no laboratory and a failed query look the same to the caller.
        Dim resultado As New ResultadoLaboratorio With {.Resultado = ""}
        Dim sqlconexion As New SqlConnection(My.Settings.conexion)
        ' Fill opens and closes the connection itself when it finds it closed.
        Dim Ad As New SqlDataAdapter("Consulta_MateriaLaboratorio", sqlconexion)
        Ad.SelectCommand.CommandType = CommandType.StoredProcedure
        ' The key arrives as text for an Int parameter and is converted when the command runs. A
        ' non-numeric key makes Fill throw, which the Catch absorbs.
        Ad.SelectCommand.Parameters.Add("@clave_materia", SqlDbType.Int, 5).Value = clave_materia
        Ad.SelectCommand.Parameters.Add("@cve_carrera", SqlDbType.Char, 3).Value = carrera
        Ad.SelectCommand.Parameters.Add("@cve_plan_estudios", SqlDbType.Int, 4).Value = plan
        Try
            Dim DT As New DataTable
            Ad.Fill(DT)
            If DT.Rows.Count > 0 Then
                resultado.Resultado = "materia"
                ' Only the first row's laboratory is taken.
                resultado.ClaveLaboratorio = DT.Rows(0)("clave_laboratorio")
            End If
        Catch ex As Exception
        Finally
            Ad.Dispose()
        End Try
        Return resultado
    End Function

    ''' <summary>
    ''' Saves the stage under capture row by row: a partial's grade, absences and classes taught
    ''' (type 8), the partial average (9) or the ordinary exam (10) into alumnos_parciales,
    ''' unpublished, and the weighted ordinario into the kardex. Empty cells are skipped. Returns
    ''' False, naming the students not saved, when a row fails.
    ''' </summary>
    Public Function Codigo_Guardar(ByRef dgv_datos As DataGridView, ByVal obj_tipo_examen As Comunes.TIPOSEXAMEN_MEDICINA, ByVal clave_ciclo_escolar As String, ByVal periodo As String, ByVal clave_materia As String, ByVal clave_grupo As String, ByVal rpe_profesor As String, ByVal captura_calificacion As String, ByRef lab_guardando As Label, ByRef modifico As Boolean, ByVal DT_Inscripciones As DataTable, ByVal DT_Faltas As DataTable, ByVal ordinario As Boolean, ByRef calificaciones_promedio_parcial As Boolean, ByVal fecha_entrega_calificaciones As String, ByVal chb_no_acta As CheckBox, ByVal tb_no_acta As TextBox, ByRef deshabilitar As Boolean, ByVal fecha_captura_acta As String, ByRef hayCalificaciones As Boolean, ByRef lPonderaciones_Grupos_Anteriores As ArrayList, ByRef DS_CalificacionesAlumnos As DataSet, ByVal fecha_aplicacion_examen As String, Optional ByVal no_clases_impartidas As Short = 0) As Boolean
        Dim OBJ_COMUNES_CALIF As New Comunes
        ' Only the weighted ordinario goes to the kardex. Every other stage goes through
        ' Guarda_CalificacionParcial_BD.
        Dim es_kardex As Boolean = ordinario AndAlso obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.ORD
        Dim columna As String = "parcial" & CShort(obj_tipo_examen)
        ' Examples: partial 2 reads "parcial2". In the ordinario capture, PROM_PARCIAL reads
        ' "promedio_parcial", PARC_ORD reads "parcial_ordinario" and ORD reads "ordinario".
        If ordinario Then columna = If(es_kardex, "ordinario", If(obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.PROM_PARCIAL, "promedio_parcial", "parcial_ordinario"))
        ' The acta number is sent only when its check box is ticked; otherwise "".
        Dim no_acta As String = If(chb_no_acta.Checked, tb_no_acta.Text.Trim(), "")
        Dim no_guardados As String = ""
        ' Shown and repainted at once, because the loop below runs on the UI thread and holds off
        ' normal painting.
        lab_guardando.Visible = True
        lab_guardando.Refresh()
        For Each renglon As DataGridViewRow In dgv_datos.Rows
            Dim calificacion As String = Convert.ToString(renglon.Cells(columna).Value).Trim()
            ' Empty cells are neither saved nor counted as failures.
            If calificacion = "" Then Continue For
            Dim guardo As Boolean
            If es_kardex Then
                ' A kardex row counts as saved only when Compartida reports INSERTADA.
                guardo = Compartida.Inserta_Kardex_BD(clave_ciclo_escolar, periodo, clave_materia, clave_grupo, Comunes.TIPOSEXAMEN_MEDICINA.MEDICINA_ORDINARIO, rpe_profesor, no_acta, captura_calificacion, 0, renglon, "", 0, 0, ordinario, " "c, "", renglon.Cells("cve_plan_estudios").Value, renglon.Cells("cve_carrera").Value, renglon.Cells("generacion").Value, fecha_captura_acta, fecha_entrega_calificaciones, fecha_aplicacion_examen, OBJ_COMUNES_CALIF, False, My.Settings.conexion, 0, 0, "", 0, 0, 0, 5, False) = Compartida.TIPOS_INSERCION_CAL.INSERTADA
            Else
                ' Absences come from the partial's own faltas column; ordinario stages store "0".
                ' Val("") is 0, so an empty absences cell saves 0.
                Dim faltas As String = If(ordinario, "0", Convert.ToString(renglon.Cells("faltas" & CShort(obj_tipo_examen)).Value))
                ' The type text becomes its position plus one: "EO" gives 1 and "NA" gives 5. Any
                ' other text, "" included, gives -1 + 1 = 0. Partial captures always send 0.
                Dim reg_adm As Integer = If(ordinario, Array.IndexOf(New String() {"EO", "EE", "ET", "RM", "NA"}, Convert.ToString(renglon.Cells("reg_adm_" & columna).Value).Trim()) + 1, 0)
                ' A partial is saved under its number with type 8. An ordinario stage is saved
                ' with both numero_parcial and type equal to the stage (9 or 10), which is what
                ' Calcular_Promedio_Parcial_o_Parcial_Ordinario_MEDICINA later matches.
                guardo = Guarda_CalificacionParcial_BD(renglon.Cells("clave_unica").Value, clave_materia, clave_grupo, clave_ciclo_escolar, periodo, CShort(obj_tipo_examen), If(ordinario, CShort(obj_tipo_examen), 8S), calificacion, Val(faltas), reg_adm, renglon, captura_calificacion, fecha_aplicacion_examen, fecha_entrega_calificaciones, no_clases_impartidas)
            End If
            If guardo Then
                ' Set by any saved row and never cleared here.
                hayCalificaciones = True
            Else
                no_guardados &= vbCrLf & Convert.ToString(renglon.Cells("nombre_alumno").Value)
            End If
        Next
        lab_guardando.Visible = False
        lab_guardando.Refresh()
        ' On any failure modifico stays as it was, so the capture still counts as having unsaved
        ' changes.
        If no_guardados <> "" Then
            MessageBox.Show("No se guardaron las calificaciones de:" & no_guardados, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If
        modifico = False
        ' True only after saving the partial average in the ordinario capture; every other
        ' successful save clears it.
        calificaciones_promedio_parcial = ordinario AndAlso obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.PROM_PARCIAL
        Return True
    End Function

    ''' <summary>Writes (or rewrites) one student's grade of a stage into alumnos_parciales, unpublished.</summary>
    Private Function Guarda_CalificacionParcial_BD(ByVal clave_unica As String, ByVal clave_materia As String, ByVal clave_grupo As String, ByVal ciclo As String, ByVal periodo As String, ByVal numero_parcial As Short, ByVal clave_tipo_examen As Short, ByVal calificacion As String, ByVal faltas As Short, ByVal id_modalidad_sd As Short, ByVal renglon As DataGridViewRow, ByVal modifico As String, ByVal fecha_aplicacion_examen As String, ByVal fecha_entrega_calificaciones As String, ByVal no_clases As Short) As Boolean
        Dim sqlconexion As New SqlConnection(My.Settings.conexion)
        Dim Ad As New SqlDataAdapter("Guarda_CalificacionParcial", sqlconexion)
        Ad.SelectCommand.CommandType = CommandType.StoredProcedure
        ' Keys arrive as text for Int parameters and are converted when the command runs. A
        ' conversion failure inside Fill lands in the Catch and gives False.
        Ad.SelectCommand.Parameters.Add("@clave_unica", SqlDbType.Int, 7).Value = clave_unica
        Ad.SelectCommand.Parameters.Add("@clave_materia", SqlDbType.Int, 5).Value = clave_materia
        Ad.SelectCommand.Parameters.Add("@clave_grupo", SqlDbType.Char, 3).Value = clave_grupo
        Ad.SelectCommand.Parameters.Add("@ciclo", SqlDbType.Char, 9).Value = ciclo
        Ad.SelectCommand.Parameters.Add("@periodo", SqlDbType.Char, 2).Value = periodo
        Ad.SelectCommand.Parameters.Add("@numero_parcial", SqlDbType.Int, 2).Value = numero_parcial
        Ad.SelectCommand.Parameters.Add("@clave_tipo_examen", SqlDbType.Int, 2).Value = clave_tipo_examen
        Ad.SelectCommand.Parameters.Add("@calificacion", SqlDbType.Char, 4).Value = calificacion
        Ad.SelectCommand.Parameters.Add("@faltas", SqlDbType.Int, 3).Value = faltas
        Ad.SelectCommand.Parameters.Add("@no_clases", SqlDbType.Int, 3).Value = no_clases
        Ad.SelectCommand.Parameters.Add("@id_modalidad_sd", SqlDbType.Int, 1).Value = id_modalidad_sd
        Ad.SelectCommand.Parameters.Add("@cve_plan_estudios", SqlDbType.Int, 4).Value = renglon.Cells("cve_plan_estudios").Value
        Ad.SelectCommand.Parameters.Add("@cve_carrera", SqlDbType.Char, 3).Value = renglon.Cells("cve_carrera").Value
        Ad.SelectCommand.Parameters.Add("@generacion", SqlDbType.Int, 4).Value = renglon.Cells("generacion").Value
        ' CType parses the text with the current culture. This runs before the Try, so a text that
        ' is not a date throws to the caller instead of giving False.
        Ad.SelectCommand.Parameters.Add("@fecha_aplicacion_examen", SqlDbType.DateTime).Value = CType(fecha_aplicacion_examen, Date)
        Ad.SelectCommand.Parameters.Add("@fecha_entrega_calificaciones", SqlDbType.DateTime).Value = CType(fecha_entrega_calificaciones, Date)
        Ad.SelectCommand.Parameters.Add("@modifico", SqlDbType.VarChar, 50).Value = modifico
        Try
            Dim DT As New DataTable
            Ad.Fill(DT)
            ' Success means the procedure returns a first cell equal to 1. No rows, another value
            ' or an exception give False.
            Return DT.Rows.Count > 0 AndAlso DT.Rows(0).Item(0) = 1
        Catch ex As Exception
            Return False
        Finally
            Ad.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Fills the weighted ordinario column col_modificando and its type column col_modificando + 1
    ''' from the stage grades gathered in lponderacion. Two numeric grades give their mean;
    ''' otherwise the SD/NP combinations below choose fixed values. regreso is set True on return.
    ''' obj_inserto_ponderacion is set only when some row was written.
    ''' </summary>
    Public Function Inserta_lPonderacion_DataGridCYBEFEN(ByVal lponderacion As DataSet, ByVal dgv_datos As DataGridView, ByRef col_modificando As Int16, _
                                                           ByVal existe_parcial_ordinario As Boolean, ByVal existe_promedio_parcial As Boolean, ByVal existe_ordinario As Boolean, _
                    ByRef obj_inserto_ponderacion As ComunesCalif.Comunes.INSERTO_PONDERACION, ByRef regreso As Boolean, ByVal ds_datos As DataSet, ByVal clave_materia As String) As DataGridView

        Dim OBJ_COMUNES_CALIF As ComunesCalif.Comunes = Nothing
        If OBJ_COMUNES_CALIF Is Nothing Then
            OBJ_COMUNES_CALIF = New ComunesCalif.Comunes
        End If


        'Recorrer el arreglo lponderacion y debemos sacar la clave unica | calificacion | numero parcial
        If Not (lponderacion Is Nothing) AndAlso lponderacion.Tables.Count > 0 AndAlso lponderacion.Tables(0).Rows.Count > 0 Then

            ' Groups each student's stage grades by clave_unica converted to Int32, so the keys
            ' must be numeric.
            Dim dicCalifPorParcial As New Dictionary(Of Int32, List(Of CalificacionParcial))
            For Each dr As DataRow In lponderacion.Tables(0).Rows
                Dim id = Convert.ToInt32(dr("clave_unica"))
                Dim cal = dr("calificacion").ToString().Trim()
                Dim noP = Convert.ToInt32(dr("numero_parcial"))

                If dicCalifPorParcial.ContainsKey(id) = False Then
                    dicCalifPorParcial.Add(id, New List(Of CalificacionParcial))
                End If

                dicCalifPorParcial(id).Add(New CalificacionParcial(cal, noP))
            Next

            For Each id As Int32 In dicCalifPorParcial.Keys
                Dim lcp = dicCalifPorParcial(id)
                ' Only the numeric grades, so SD and NP are excluded from the mean.
                Dim lcpNum = lcp.Where(Function(x) IsNumeric(x.Calificacion)).ToList()

                ' Exactly two numeric grades means both stages are numbers. Example: 7 and 8 give
                ' 7.5, shown "07.5".
                If lcpNum.Count = 2 Then
                    ' A plain Average: the group weights used by Peso_Parcial play no part here.
                    Dim promedio = lcpNum.Select(Function(x) Convert.ToDouble(x.Calificacion)).Average()

                    For Each row As DataGridViewRow In dgv_datos.Rows
                        ' Matches through Int32, so grid keys with leading zeros still match.
                        If Convert.ToInt32(row.Cells("clave_unica").Value) = id Then
                            row.Cells(col_modificando).Value = FormatearNumero(promedio)
                            ' Table 14 lists the subjects with a single exam. For such a subject,
                            ' a mean below 6 takes the type derived from "SD". Example: 5.5 shows
                            ' "05.5", but its type comes from "SD".
                            If verificaSiEs1ExamenMa(ds_datos.Tables(14), clave_materia) = True AndAlso promedio < 6 Then
                                row.Cells(col_modificando + 1).Value = OBJ_COMUNES_CALIF.Regresa_TipoSDxCalificacion("SD", Nothing)
                            Else
                                ' CStr gives the unformatted number, e.g. "7.5" rather than
                                ' "07.5".
                                row.Cells(col_modificando + 1).Value = OBJ_COMUNES_CALIF.Regresa_TipoSDxCalificacion(CStr(promedio), Nothing)
                            End If
                            obj_inserto_ponderacion = ComunesCalif.Comunes.INSERTO_PONDERACION.SE_INSERTO_PONDERACION
                            ' Only the first grid row for the student is written.
                            Exit For
                        End If
                    Next


                Else
                    ' Both stages SD give "SD" with the type derived from "SD".
                    If lcp.Any(Function(x) x.Calificacion = "SD" And x.NumeroParcial = 9) AndAlso lcp.Any(Function(x) x.Calificacion = "SD" And x.NumeroParcial = 10) Then
                        For Each row As DataGridViewRow In dgv_datos.Rows
                            If Convert.ToInt32(row.Cells("clave_unica").Value) = id Then
                                row.Cells(col_modificando).Value = "SD"
                                row.Cells(col_modificando + 1).Value = OBJ_COMUNES_CALIF.Regresa_TipoSDxCalificacion("SD", Nothing)
                                obj_inserto_ponderacion = ComunesCalif.Comunes.INSERTO_PONDERACION.SE_INSERTO_PONDERACION
                                Exit For
                            End If
                        Next

                    ElseIf lcp.Any(Function(x) IsNumeric(x.Calificacion) AndAlso Convert.ToDouble(x.Calificacion) < 6 And IsNumeric(x.Calificacion) AndAlso Convert.ToDouble(x.Calificacion) >= 5 And x.NumeroParcial = 9) AndAlso lcp.Any(Function(x) x.Calificacion = "SD" And x.NumeroParcial = 10) Then
                        For Each row As DataGridViewRow In dgv_datos.Rows
                            If Convert.ToInt32(row.Cells("clave_unica").Value) = id Then
                                row.Cells(col_modificando).Value = "SD"
                                ' A single-exam subject takes its type from "SD"; any other takes
                                ' it from "05.5".
                                If verificaSiEs1ExamenMa(ds_datos.Tables(14), clave_materia) = True Then
                                    row.Cells(col_modificando + 1).Value = OBJ_COMUNES_CALIF.Regresa_TipoSDxCalificacion("SD", Nothing)
                                Else
                                    row.Cells(col_modificando + 1).Value = OBJ_COMUNES_CALIF.Regresa_TipoSDxCalificacion("05.5", Nothing)
                                End If
                                obj_inserto_ponderacion = ComunesCalif.Comunes.INSERTO_PONDERACION.SE_INSERTO_PONDERACION
                                Exit For
                            End If
                        Next

                    ElseIf lcp.Any(Function(x) IsNumeric(x.Calificacion) AndAlso Convert.ToDouble(x.Calificacion) < 5 And x.NumeroParcial = 9) AndAlso lcp.Any(Function(x) x.Calificacion = "SD" And x.NumeroParcial = 10) Then
                        For Each row As DataGridViewRow In dgv_datos.Rows
                            If Convert.ToInt32(row.Cells("clave_unica").Value) = id Then
                                row.Cells(col_modificando).Value = "SD"
                                ' col_modificando - 1 is the type column of parcial_ordinario when
                                ' col_modificando is the ordinario column (11 with two partials).
                                ' "RM" there makes the type come from "SD"; anything else gives
                                ' the type of "04.5".
                                If row.Cells(col_modificando - 1).Value.trim() = "RM" Then
                                    row.Cells(col_modificando + 1).Value = OBJ_COMUNES_CALIF.Regresa_TipoSDxCalificacion("SD", Nothing)
                                    obj_inserto_ponderacion = ComunesCalif.Comunes.INSERTO_PONDERACION.SE_INSERTO_PONDERACION
                                Else
                                    row.Cells(col_modificando + 1).Value = OBJ_COMUNES_CALIF.Regresa_TipoSDxCalificacion("04.5", Nothing)
                                    obj_inserto_ponderacion = ComunesCalif.Comunes.INSERTO_PONDERACION.SE_INSERTO_PONDERACION
                                End If

                                Exit For
                            End If
                        Next

                    ElseIf lcp.Any(Function(x) IsNumeric(x.Calificacion) AndAlso Convert.ToDouble(x.Calificacion) >= 5 And x.NumeroParcial = 9) AndAlso lcp.Any(Function(x) x.Calificacion = "SD" And x.NumeroParcial = 10) Then
                        For Each row As DataGridViewRow In dgv_datos.Rows
                            If Convert.ToInt32(row.Cells("clave_unica").Value) = id Then
                                row.Cells(col_modificando).Value = "SD"
                                If row.Cells(col_modificando - 1).Value.trim() = "RM" Then
                                    row.Cells(col_modificando + 1).Value = OBJ_COMUNES_CALIF.Regresa_TipoSDxCalificacion("SD", Nothing)
                                    obj_inserto_ponderacion = ComunesCalif.Comunes.INSERTO_PONDERACION.SE_INSERTO_PONDERACION
                                Else
                                    row.Cells(col_modificando + 1).Value = OBJ_COMUNES_CALIF.Regresa_TipoSDxCalificacion("05.5", Nothing)
                                    obj_inserto_ponderacion = ComunesCalif.Comunes.INSERTO_PONDERACION.SE_INSERTO_PONDERACION
                                End If

                                Exit For
                            End If
                        Next

                    ElseIf lcp.Any(Function(x) IsNumeric(x.Calificacion) AndAlso Convert.ToDouble(x.Calificacion) <= 5 And x.NumeroParcial = 9) AndAlso lcp.Any(Function(x) x.Calificacion = "SD" And x.NumeroParcial = 10) Then
                        For Each row As DataGridViewRow In dgv_datos.Rows
                            If Convert.ToInt32(row.Cells("clave_unica").Value) = id Then
                                row.Cells(col_modificando).Value = "05.0"
                                row.Cells(col_modificando + 1).Value = OBJ_COMUNES_CALIF.Regresa_TipoSDxCalificacion("4.0", Nothing)
                                obj_inserto_ponderacion = ComunesCalif.Comunes.INSERTO_PONDERACION.SE_INSERTO_PONDERACION
                                Exit For
                            End If
                        Next

                    ElseIf lcp.Any(Function(x) IsNumeric(x.Calificacion) AndAlso Convert.ToDouble(x.Calificacion) >= 6 And x.NumeroParcial = 9) AndAlso lcp.Any(Function(x) x.Calificacion = "NP" And x.NumeroParcial = 10) Then
                        For Each row As DataGridViewRow In dgv_datos.Rows
                            If Convert.ToInt32(row.Cells("clave_unica").Value) = id Then
                                row.Cells(col_modificando).Value = "SD"
                                row.Cells(col_modificando + 1).Value = OBJ_COMUNES_CALIF.Regresa_TipoSDxCalificacion("05.5", Nothing)
                                obj_inserto_ponderacion = ComunesCalif.Comunes.INSERTO_PONDERACION.SE_INSERTO_PONDERACION
                                Exit For
                            End If
                        Next

                    End If
                End If


            Next

        End If

        ' Set regardless of whether any row was written.
        regreso = True

        Inserta_lPonderacion_DataGridCYBEFEN = dgv_datos

    End Function

End Module
