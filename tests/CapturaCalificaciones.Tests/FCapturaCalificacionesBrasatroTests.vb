''' <summary>
''' FCapturaCalificaciones_Brasatro as the grades system opens it, on groups M81 (partials), M82
''' (ordinario by stages), M83 (partial average) and M84 (no grades yet) of subject 1234.
''' </summary>
Module FCapturaCalificacionesBrasatroTests

    ''' <summary>The screen for the group and exam, shown; a partial capture first asks for the classes taught.</summary>
    Function AbrirMedicina(ByVal tipo As Type, ByVal grupo As String, ByVal examen As TIPOSEXAMEN_MEDICINA, ByVal ordinario As Boolean, Optional ByVal clases As String = "28", Optional ByVal caso As Short = 0) As Form
        ' The constructor is matched by position, so both screen types must take this same
        ' argument list in this order. Only grupo, examen, ordinario and caso vary between tests.
        Dim f As Form = CType(Activator.CreateInstance(tipo, Cadena, "2026-2027", "01", "1234", grupo, "5555", "captura", examen, "Materia de Ejemplo", "Profesor de Ejemplo", "7-9", 1S, 3S, ordinario, "001", 2020S, "015", "A"c, caso), Form)
        ' A partial capture brings up the classes-taught dialog while the form starts, so the
        ' answer is queued before Show. Its controls are looked up by name among the dialog's
        ' direct children only.
        If Not ordinario Then
            Hacer(Sub(d)
                      CType(d.Controls("tb_no_clases"), TextBox).Text = clases
                      CType(d.Controls("b_aceptar"), Button).PerformClick()
                  End Sub)
        End If
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    ''' <summary>Clicks the cell, then types the value and presses the key there (Teclado).</summary>
    Sub Capturar(ByVal dgv As DataGridView, ByVal col As Integer, ByVal ren As Integer, ByVal valor As String, Optional ByVal clave As Keys = Keys.Enter)
        ' Clic takes the row before the column name, the reverse of this method's own parameter
        ' order.
        Clic(dgv, ren, dgv.Columns(col).Name)
        Teclear(dgv, valor)
        Pulsar(dgv, clave)
    End Sub

    Function Consulta(ByVal sql As String) As String
        Dim DT As New DataTable
        Using Ad As New SqlDataAdapter(sql, Cadena)
            Ad.Fill(DT)
        End Using
        ' Rows are joined by semicolons and fields by commas, each field trimmed. Two rows read as
        ' 100081,8;100082,NP, and an empty result is the empty string that several tests compare
        ' against.
        Return String.Join(";", DT.Rows.Cast(Of DataRow).Select(Function(r) String.Join(",", r.ItemArray.Select(Function(v) Convert.ToString(v).Trim()))))
    End Function

    Sub Ejecuta(ByVal sql As String)
        Using cn As New SqlConnection(Cadena)
            cn.Open()
            ' Runs the text as one batch, so several statements separated by semicolons go through
            ' in one call.
            Call New SqlCommand(sql, cn).ExecuteNonQuery()
        End Using
    End Sub

    Public Sub Abrir_grupo_carga_parciales_y_pide_clases_impartidas()
        Dim f = CType(AbrirMedicina(GetType(FCapturaCalificaciones_Brasatro), "M81", TIPOSEXAMEN_MEDICINA.P3, False), FCapturaCalificaciones_Brasatro)
        Igual(3, f.dgv_datos.Rows.Count, "alumnos")
        Igual("9", CStr(f.dgv_datos.Rows(0).Cells("parcial1").Value), "parcial 1 publicado")
        Igual("28", f.tb_no_clases.Text, "clases impartidas")
        Cierto(Not f.dgv_datos.Columns(COLUMNAS.FP3).ReadOnly AndAlso f.dgv_datos.Columns(COLUMNAS.FP2).ReadOnly, "se captura el parcial 3")
        Cierto(f.b_parc_ordinario.Enabled AndAlso f.b_parc_ordinario.Text = "PARCIAL 3", "botón de la etapa")
    End Sub

    Public Sub Parcial_1_abre_su_columna_y_guarda_como_parcial_1()
        Dim f = CType(AbrirMedicina(GetType(FCapturaCalificaciones_Brasatro), "M84", TIPOSEXAMEN_MEDICINA.P1, False), FCapturaCalificaciones_Brasatro)
        Cierto(Not f.dgv_datos.Columns(COLUMNAS.FP1).ReadOnly AndAlso f.b_parc_ordinario.Text = "PARCIAL 1", "se captura el parcial 1")
        For i As Integer = 0 To 2
            ' One value is typed per row. The last row is stored as 07.0, while the earlier 9 and
            ' 8 stay as typed, as the query below shows.
            Capturar(f.dgv_datos, COLUMNAS.FP1, i, {"9", "8", "7"}(i))
        Next
        ' The save asks for confirmation, so the Yes is queued before the click.
        Responder(DialogResult.Yes)
        f.b_parc_ordinario.PerformClick()
        Igual("100081,9;100082,8;100083,07.0", Consulta("SELECT clave_unica, calificacion FROM alumnos_parciales WHERE clave_grupo = 'M84' AND numero_parcial = 1 AND clave_tipo_examen = 8 ORDER BY clave_unica"))
        ' Group M84 is also used by the Cybefen tests, and every test runs against the same
        ' database, so the rows saved here are removed.
        Ejecuta("DELETE FROM alumnos_parciales WHERE clave_grupo = 'M84'")
    End Sub

    Public Sub Capturar_valida_formatea_y_pasa_a_faltas()
        Dim f = CType(AbrirMedicina(GetType(FCapturaCalificaciones_Brasatro), "M81", TIPOSEXAMEN_MEDICINA.P3, False), FCapturaCalificaciones_Brasatro)
        Dim dgv = f.dgv_datos
        Capturar(dgv, COLUMNAS.FP3, 0, "8")
        ' A value above 10 is rejected and its cell cleared; a lowercase sd comes back as SD.
        Capturar(dgv, COLUMNAS.FP3, 1, "12")
        Igual("", CStr(dgv.Rows(1).Cells(COLUMNAS.FP3).Value), "calificación mayor a 10 se borra")
        Capturar(dgv, COLUMNAS.FP3, 1, "sd")
        Igual("SD", CStr(dgv.Rows(1).Cells(COLUMNAS.FP3).Value))
        Capturar(dgv, COLUMNAS.FP3, 2, "7")
        Igual("07.0", CStr(dgv.Rows(2).Cells(COLUMNAS.FP3).Value), "última fila formateada")
        ' After the last row of grades the capture moves on to absences: the absences column opens
        ' and the grade column locks.
        Cierto(Not dgv.Columns(COLUMNAS.P3).ReadOnly AndAlso dgv.Columns(COLUMNAS.FP3).ReadOnly, "sigue con las faltas")
        Capturar(dgv, COLUMNAS.P3, 0, "x")
        Igual("", CStr(dgv.Rows(0).Cells(COLUMNAS.P3).Value), "faltas solo números")
    End Sub

    Public Sub Guardar_parcial_escribe_calificaciones_y_faltas()
        Dim f = CType(AbrirMedicina(GetType(FCapturaCalificaciones_Brasatro), "M81", TIPOSEXAMEN_MEDICINA.P3, False), FCapturaCalificaciones_Brasatro)
        Dim dgv = f.dgv_datos
        For i As Integer = 0 To 2
            Capturar(dgv, COLUMNAS.FP3, i, {"8", "sd", "7.5"}(i))
        Next
        For i As Integer = 0 To 2
            Capturar(dgv, COLUMNAS.P3, i, CStr(i))
        Next
        Responder(DialogResult.Yes)
        f.b_parc_ordinario.PerformClick()
        ' Absences are the row index (0, 1, 2). Every row carries the 28 classes from the opening
        ' dialog and 0 in publicada, and 7.5 is stored as 07.5.
        Igual("100081,8,0,28,0;100082,SD,1,28,0;100083,07.5,2,28,0", Consulta("SELECT clave_unica, calificacion, faltas, no_clases, publicada FROM alumnos_parciales WHERE clave_grupo = 'M81' AND numero_parcial = 3 AND clave_tipo_examen = 8 ORDER BY clave_unica"))
        Cierto(f.dgv_datos.ReadOnly AndAlso Not f.gb_guardar.Enabled, "la captura queda cerrada")
        Ejecuta("DELETE FROM alumnos_parciales WHERE clave_grupo = 'M81' AND numero_parcial = 3")
    End Sub

    Public Sub Guardar_ordinario_por_etapas_pondera_y_llega_al_kardex()
        Dim f = CType(AbrirMedicina(GetType(FCapturaCalificaciones_Brasatro), "M82", TIPOSEXAMEN_MEDICINA.ORD, True), FCapturaCalificaciones_Brasatro)
        Dim col As Integer = f.dgv_datos.Columns("parcial_ordinario").Index
        Cierto(Not f.dgv_datos.Columns(col).ReadOnly AndAlso f.b_parc_ordinario.Enabled, "abre en el examen ordinario")
        For i As Integer = 0 To 2
            Capturar(f.dgv_datos, col, i, {"08.0", "06.0", "sd"}(i))
        Next
        Responder(DialogResult.Yes)
        f.b_parc_ordinario.PerformClick()
        ' The stage is saved with clave_tipo_examen 10, with every value exactly as typed, SD
        ' included.
        Igual("100081,08.0;100082,06.0;100083,SD", Consulta("SELECT clave_unica, calificacion FROM alumnos_parciales WHERE clave_grupo = 'M82' AND clave_tipo_examen = 10 ORDER BY clave_unica"))
        f.Dispose()

        ' Marking the rows as published in the database is what lets the reopened screen offer the
        ' final ordinary save.
        Ejecuta("UPDATE alumnos_parciales SET publicada = 1 WHERE clave_grupo = 'M82'")
        f = CType(AbrirMedicina(GetType(FCapturaCalificaciones_Brasatro), "M82", TIPOSEXAMEN_MEDICINA.ORD, True), FCapturaCalificaciones_Brasatro)
        ' b_ordinario is shown but stays disabled until both date pickers are checked.
        Cierto(f.b_ordinario.Visible AndAlso Not f.b_ordinario.Enabled, "el ordinario espera las fechas")
        f.dtp_fecha_aplicacion.Checked = True
        f.dtp_fecha_entrega.Checked = True
        f.dtp_fecha_entrega.Value = New Date(2026, 12, 15)
        Cierto(f.b_ordinario.Enabled, "con las fechas se puede guardar")
        Responder(DialogResult.Yes)
        f.b_ordinario.PerformClick()
        ' The kardex gets the weighted grade and a status for each student: 08.0 becomes 08.5 and
        ' 06.0 becomes 06.5, both with A, while SD stays SD with R.
        Igual("100081,08.5,A;100082,06.5,A;100083,SD,R", Consulta("SELECT clave_unica, calificacion, estado_materia FROM kardex WHERE clave_grupo = 'M82' AND clave_tipo_examen = 1 ORDER BY clave_unica"))
        Ejecuta("DELETE FROM kardex WHERE clave_grupo = 'M82'; DELETE FROM alumnos_parciales WHERE clave_grupo = 'M82' AND clave_tipo_examen = 10")
    End Sub

    Public Sub Promedio_parcial_de_otro_profesor_se_calcula_o_se_pondera()
        ' Without a weighting registered, then weighted 20, 30 and 50.
        For Each ponderacion As String In {"", "('2026-2027', '01', 'M83', 1234, 5555, 1, 20, 0, 2), ('2026-2027', '01', 'M83', 1234, 5555, 2, 30, 0, 2), ('2026-2027', '01', 'M83', 1234, 5555, 3, 50, 0, 2)"}
            If ponderacion <> "" Then Ejecuta("INSERT INTO ponderaciones VALUES " & ponderacion)
            ' Opening shows a message naming the student who lacks a partial. It is answered with
            ' OK and then read as the last message seen.
            Responder(DialogResult.OK)
            Dim f = AbrirMedicina(GetType(FCapturaCalificaciones_Brasatro), "M83", TIPOSEXAMEN_MEDICINA.ORD, True, , CASOS_PONDERACION.PARCIALES_CAPTURAN_OTRO_PROFESOR)
            Cierto(Mensajes.Last().Contains("MEDINA CRUZ EVA"), "nombra a quien le falta un parcial")
            ' The third student's average stays empty, which gives the trailing semicolon. With
            ' the 20, 30 and 50 weights, the first two averages move from 08.0 and 07.0 to 08.3
            ' and 07.3.
            Igual(If(ponderacion = "", "08.0;07.0;", "08.3;07.3;"), String.Join(";", CType(f, FCapturaCalificaciones_Brasatro).dgv_datos.Rows.Cast(Of DataGridViewRow).Select(Function(r) Convert.ToString(r.Cells("promedio_parcial").Value))))
            f.Dispose()
        Next
        ' Deleted only after both passes, because the first pass needs the group to have no
        ' weighting.
        Ejecuta("DELETE FROM ponderaciones WHERE clave_grupo = 'M83'")
    End Sub

    Public Sub Salir_pregunta_y_cerrar_sin_salir_lo_impide()
        Dim f = CType(AbrirMedicina(GetType(FCapturaCalificaciones_Brasatro), "M81", TIPOSEXAMEN_MEDICINA.P3, False), FCapturaCalificaciones_Brasatro)
        ' No answer is queued, yet the first Close leaves the form visible.
        f.Close()
        Cierto(f.Visible, "el primer cierre se detiene")
        Responder(DialogResult.No)
        f.Close()
        Cierto(f.Visible, "No se queda")
        Responder(DialogResult.Yes)
        f.b_salir.PerformClick()
        Cierto(Not f.Visible, "Salir cierra")
    End Sub

    Public Sub Ponderacion_del_ordinario_promedia_dos_y_resuelve_SD_NP()
        ' Per student: partial average (9), ordinary exam (10), the column left of the grade; expected grade and type.
        Dim casos As String(,) = {{"07.0", "08.0", "", "07.5", "EO"}, {"SD", "SD", "", "SD", "RM"}, {"05.5", "SD", "", "SD", "EE"},
                                  {"04.0", "SD", "RM", "SD", "RM"}, {"04.0", "SD", "EO", "SD", "ET"}, {"07.0", "NP", "", "SD", "EE"}, {"05.0", "06.0", "", "05.5", "EE"}}
        ' A bare grid with the four columns the method reads. Cell 1 holds the previous value, and
        ' cells 2 and 3 receive the grade and its type.
        Dim dgv As New DataGridView()
        For Each nombre In {"clave_unica", "anterior", "calificacion", "reg_adm"}
            dgv.Columns.Add(nombre, nombre)
        Next
        Dim DT As New DataTable
        DT.Columns.Add("clave_unica")
        DT.Columns.Add("calificacion")
        DT.Columns.Add("numero_parcial", GetType(Integer))
        For i As Integer = 0 To casos.GetLength(0) - 1
            dgv.Rows.Add(i + 1, casos(i, 2), "", "")
            ' Each student gets two source rows with the same clave_unica as its grid row:
            ' numero_parcial 9 for the partial average and 10 for the ordinary exam.
            DT.Rows.Add(i + 1, casos(i, 0), 9)
            DT.Rows.Add(i + 1, casos(i, 1), 10)
        Next
        Dim DS As New DataSet
        DS.Tables.Add(DT)
        Dim ds_datos As New DataSet
        ' Fifteen empty tables exist only so that index 14 is valid. That table's clave_materia
        ' list is what the second call changes.
        For i As Integer = 0 To 14
            ds_datos.Tables.Add(New DataTable)
        Next
        ds_datos.Tables(14).Columns.Add("clave_materia")
        Dim inserto As INSERTO_PONDERACION
        Dim regreso As Boolean
        ' Worked cases: 07.0 with 08.0 gives 07.5 EO, and 05.0 with 06.0 gives 05.5 EE. An SD or
        ' NP in the exam gives SD, whose type depends on the partial average and the previous
        ' value: RM stays RM, and EO turns to ET.
        Inserta_lPonderacion_DataGridCYBEFEN(DS, dgv, 2S, True, True, False, inserto, regreso, ds_datos, "1234")
        For i As Integer = 0 To casos.GetLength(0) - 1
            Igual(casos(i, 3) & " " & casos(i, 4), dgv.Rows(i).Cells(2).Value & " " & dgv.Rows(i).Cells(3).Value, "caso " & i)
        Next
        Igual(INSERTO_PONDERACION.SE_INSERTO_PONDERACION, inserto)
        ' A subject of one exam takes the SD type when the average fails.
        ds_datos.Tables(14).Rows.Add("1234")
        ' Run again on the same grid: row 6 (average 05.5) and row 2 (05.5 with SD) both switch
        ' from EE to RM.
        Inserta_lPonderacion_DataGridCYBEFEN(DS, dgv, 2S, True, True, False, inserto, regreso, ds_datos, "1234")
        Igual("RM", CStr(dgv.Rows(6).Cells(3).Value), "materia de un examen")
        Igual("RM", CStr(dgv.Rows(2).Cells(3).Value), "materia de un examen, SD")
    End Sub

End Module
