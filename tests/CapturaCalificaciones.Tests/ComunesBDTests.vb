''' <summary>
''' Comunes' database methods against the stand-in, on the seeded group A01 of subject 1234
''' (cycle 2026-2027 01, rpe 5555, students 100001-100005, three partials).
''' </summary>
Module ComunesBDTests

    ''' <summary>
    ''' Grupo builds a new Comunes and reloads the whole capture DataSet on every call. ordinario 0
    ''' means partial capture and 1 means ordinary capture.
    ''' </summary>
    Private Function Grupo(ByVal ordinario As Short, Optional ByVal clave_grupo As String = "A01") As DataSet
        Return New Comunes().Consulta_Capturas_BD("2026-2027", "01", clave_grupo, "1234", "CONOCIDO", ordinario, Cadena)
    End Function

    ''' <summary>
    ''' Renglon matches a student key and, unless numero_parcial is -1, a partial number. First
    ''' throws when nothing matches, so a missing seeded row fails the test with an exception
    ''' instead of a false comparison.
    ''' </summary>
    Private Function Renglon(ByVal DT As DataTable, ByVal clave_unica As Integer, Optional ByVal numero_parcial As Integer = -1) As DataRow
        Return DT.Rows.Cast(Of DataRow).First(Function(r) CInt(r("clave_unica")) = clave_unica AndAlso
                                                  (numero_parcial = -1 OrElse CInt(r("numero_parcial")) = numero_parcial))
    End Function

    Public Sub Consulta_Capturas_carga_el_grupo_para_captura_de_parciales()
        ' The DataSet holds 17 tables by position. Those checked here: 0 participants, 1 published
        ' partial grades, 2 publication state, 4 area and department, 5 classes per partial, 6
        ' enrolments, 7 absences, 8 social service level, 9 partials per subject, 13 weightings,
        ' 14 single-exam subjects, 15 payment settings, 16 student payment state.
        Dim ds As DataSet = Grupo(0)
        Igual(17, ds.Tables.Count, "tablas")
        Igual(5, ds.Tables(0).Rows.Count, "participantes")
        ' clave_unica must stay in column 0, because Item(0) reads the column by position.
        Igual(100001, ds.Tables(0).Rows(0).Item(0), "clave_unica en la columna 0, por nombre")
        Igual("ALVAREZ RUIZ ANA", ds.Tables(0).Rows(0)("alumno"), "nombre")
        Igual("6", Renglon(ds.Tables(1), 100002, 1)("calificacion"), "parcial 1 publicado")
        Igual(2, Renglon(ds.Tables(1), 100002, 1)("faltas"), "faltas del parcial 1")
        ' Grades of a partial that is not yet published are left out of table 1 entirely.
        Cierto(Not ds.Tables(1).Rows.Cast(Of DataRow).Any(Function(r) CInt(r("numero_parcial")) = 2), "el parcial 2 sin publicar no está en la tabla 1")
        Igual(HAY_PARCIALES.SI_HAY, New Comunes().Regresa_HayParciales(ds, 3), "hay parciales")
        ' BuscaCalificacionesNoPublicadas returns False while the partial is still pending and
        ' True once it is published.
        Igual(False, BuscaCalificacionesNoPublicadas(ds.Tables(2), 2, "001", False), "parcial 2 pendiente de publicar")
        Igual(True, BuscaCalificacionesNoPublicadas(ds.Tables(2), 1, "001", False), "parcial 1 publicado")
        Dim area As Integer
        Cierto(Regresa_Area(ds.Tables(4), area), "área")
        Igual(1, area, "área de la materia")
        Igual(10, ds.Tables(4).Rows(0)("clave_departamento"), "departamento")
        Igual(28, CInt(ds.Tables(5).Rows.Cast(Of DataRow).First(Function(r) CInt(r("numero_parcial")) = 2)("numero_clases")), "clases del parcial 2")
        Igual(5, ds.Tables(6).Rows.Count, "inscripciones")
        Igual(2, Renglon(ds.Tables(7), 100002, 1)("faltas"), "tabla de faltas")
        Dim nivel As Short = -1
        Cierto(New Comunes().Regresa_NivelServicioSocial(ds.Tables(8), nivel) AndAlso nivel = 0, "no es servicio social")
        Igual(3, CInt(ds.Tables(9).Rows(0)("parcialesxmateria")), "parciales de la materia")
        Igual(2, ds.Tables(13).Rows.Count, "ponderaciones")
        Cierto(ds.Tables(14).Rows.Cast(Of DataRow).Any(Function(r) CInt(r("clave_materia")) = 4321), "materias de un examen")
        ' In Visual Basic, Not binds more loosely than =. These lines therefore negate the whole
        ' comparison with True, not the field itself.
        Cierto(Not ds.Tables(15).Rows(0)("pagos_captura_parciales") = True, "sin pagos en parciales")
        Cierto(Not Renglon(ds.Tables(16), 100004)("pagos_al_corriente") = True, "100004 no está al corriente")
        Cierto(Renglon(ds.Tables(16), 100004)("prorroga_pago") = True, "100004 tiene prórroga")
        Cierto(Renglon(ds.Tables(16), 100001)("pagos_al_corriente") = True, "100001 al corriente")
    End Sub

    Public Sub Consulta_Capturas_en_ordinario_da_el_kardex_y_sus_pendientes()
        Dim ds As DataSet = Grupo(1)
        ' In ordinary mode, table 3 carries one kardex row per student of the group.
        Igual(5, ds.Tables(3).Rows.Count, "kardex del grupo")
        Dim publicada As Boolean = False
        Cierto(Esta_Examen_Publicado(ds, TIPOSEXAMEN_MEDICINA.ORD, publicada, True) AndAlso publicada, "ordinario publicado")
        ' In ordinary mode, partial 2 reports True, while the partial average (type 9, key "009")
        ' still reports pending.
        Igual(True, BuscaCalificacionesNoPublicadas(ds.Tables(2), 2, "001", True), "el parcial 2 no es del ordinario")
        Igual(False, BuscaCalificacionesNoPublicadas(ds.Tables(2), 9, "009", True), "promedio parcial pendiente, en ordinario")
        ' An unknown group still returns a DataSet, with an empty participants table.
        Igual(0, Grupo(1, "X00").Tables(0).Rows.Count, "grupo inexistente sin participantes")
        ' The connection string points to port 1 with a two-second timeout, so the connection
        ' fails. The method returns Nothing instead of throwing.
        Cierto(New Comunes().Consulta_Capturas_BD("2026-2027", "01", "A01", "1234", "", 0, "Data Source=127.0.0.1,1;User ID=u;Password=p;Connect Timeout=2") Is Nothing, "sin servidor da Nothing")
    End Sub

    Public Sub ObtenerNumeroParciales_da_los_de_la_materia_en_el_plan()
        Dim c As New Comunes
        ' One call takes string keys and the other takes numbers, and both must give the three
        ' partials. A plan year where the subject is absent gives 0.
        Igual(3, c.ObtenerNumeroParciales("1234", 2020, "001", Cadena), "materia 1234")
        Igual(3, c.ObtenerNumeroParciales(CInt("1234"), 2020, CInt("001"), Cadena), "carrera como número")
        Igual(0, c.ObtenerNumeroParciales("1234", 2019, "001", Cadena), "fuera del plan")
    End Sub

    Public Sub Regresa_CiclosEscolares_da_las_fechas_del_ciclo_o_el_mensaje()
        Dim c As New Comunes
        Dim msg As String = ""
        ' Regresa_CiclosEscolares_BD reads the cycle stored by setCiclo, so setCiclo has to come
        ' first. A cycle with no dates returns Nothing and fills msg.
        c.setCiclo("2026-2027")
        Dim DT As DataTable = c.Regresa_CiclosEscolares_BD(msg, Cadena)
        Igual("", msg, "sin mensaje")
        ' Valida_Fecha returns "" for a date inside the cycle and a message for a date outside it.
        Igual("", c.Valida_Fecha(New Date(2026, 10, 1), DT, "2026-2027", "01", " APLICACIÓN"), "fecha dentro del ciclo")
        Cierto(c.Valida_Fecha(New Date(2027, 3, 1), DT, "2026-2027", "01", " APLICACIÓN") <> "", "fecha fuera del ciclo")
        c.setCiclo("2030-2031")
        Cierto(c.Regresa_CiclosEscolares_BD(msg, Cadena) Is Nothing AndAlso msg <> "", "ciclo sin fechas")
    End Sub

    Public Sub Regresa_FechaxIndice_tabla_toma_las_fechas_de_la_tabla_o_de_lo_guardado()
        Dim c As New Comunes
        Dim ds As DataSet = Grupo(1)
        Dim aplicacion As String = "", entrega As String = "", acta As String = "", fecha_acta As String = ""
        Dim hubo_error As Boolean
        Dim salirr As SALIDA = SALIDA.NO
        ' The results come back through the by-reference arguments aplicacion, entrega, acta,
        ' fecha_acta, hubo_error and salirr. Read from the FECHAS_REQ table of the ordinary load,
        ' they give the published ordinary dates and acta "000101".
        c.Regresa_FechaxIndice_tabla(TABLAS.FECHAS_REQ, ds.Tables(TABLAS.FECHAS_REQ), "1234", TIPOSEXAMEN_MEDICINA.ORD, True, True, aplicacion, entrega, 0, "A01", Cadena, "2026-2027", "01", 2020, "001", "5555", acta, fecha_acta, hubo_error, salirr)
        Igual(New Date(2026, 12, 10), CDate(aplicacion), "aplicación del ordinario")
        Igual(New Date(2026, 12, 14), CDate(entrega), "entrega del ordinario")
        Igual("000101", acta, "acta")

        ' Nothing published for partial 2: the dates come from what the group saved.
        aplicacion = "" : entrega = ""
        c.Regresa_FechaxIndice_tabla(0, Grupo(0).Tables(0), "1234", TIPOSEXAMEN_MEDICINA.PARCIAL_2, False, False, aplicacion, entrega, 0, "A01", Cadena, "2026-2027", "01", 2020, "001", "5555", acta, fecha_acta, hubo_error, salirr)
        Igual(New Date(2026, 10, 30), CDate(aplicacion), "aplicación del parcial 2")
        Cierto(Not hubo_error, "sin error")

        aplicacion = ""
        ' Partial 3 has no dates published or saved, so aplicacion stays "".
        c.Regresa_FechaxIndice_tabla(0, Grupo(0).Tables(0), "1234", TIPOSEXAMEN_MEDICINA.PARCIAL_3, False, False, aplicacion, entrega, 0, "A01", Cadena, "2026-2027", "01", 2020, "001", "5555", acta, fecha_acta, hubo_error, salirr)
        Igual("", aplicacion, "parcial 3 sin fechas")

        ' With no table and an unreachable server, hubo_error is set and salirr becomes
        ' SALIR_ERROR, so the caller can close the form.
        c.Regresa_FechaxIndice_tabla(0, Nothing, "1234", TIPOSEXAMEN_MEDICINA.PARCIAL_3, False, False, aplicacion, entrega, 0, "A01", "Data Source=127.0.0.1,1;User ID=u;Password=p;Connect Timeout=2", "2026-2027", "01", 2020, "001", "5555", acta, fecha_acta, hubo_error, salirr)
        Cierto(hubo_error AndAlso salirr = SALIDA.SALIR_ERROR, "error: la forma puede cerrarse")
    End Sub

    Public Sub Valida_Fechas_vs_Otros_Examenes_rechaza_el_dia_de_otro_examen()
        Dim c As New Comunes
        ' The date strings use the current culture's short format, so the call receives dates as
        ' the running machine formats them.
        Dim parcial1 As String = New Date(2026, 9, 25).ToShortDateString
        ' The next-to-last numbers are the partial being captured and the subject's partial count.
        ' Capturing partial 2 on partial 1's date gives a message naming "parcial 1", while
        ' partial 1 on its own date passes.
        Dim msg As String = c.Valida_Fechas_vs_Otros_Examenes_Parciales("1234", "A01", "5555", "2026-2027", "01", parcial1, parcial1, New SqlClient.SqlConnection(Cadena), "001", 2, 3, True)
        Cierto(msg.Contains("parcial 1"), "parcial 2 el día del parcial 1: " & msg)
        Igual("", c.Valida_Fechas_vs_Otros_Examenes_Parciales("1234", "A01", "5555", "2026-2027", "01", parcial1, parcial1, New SqlClient.SqlConnection(Cadena), "001", 1, 3, True), "el parcial 1 en su propio día")
        Dim ordinario As String = New Date(2026, 12, 10).ToShortDateString
        Igual("", c.Valida_Fechas_vs_Otros_Examenes_Ordinario("1234", "A01", "5555", "2026-2027", "01", ordinario, ordinario, New SqlClient.SqlConnection(Cadena), "001", 1, True), "el ordinario en su día")
        ' Only the second date differs from the passing case above, and setting it to partial 1's
        ' day is enough to be rejected.
        Cierto(c.Valida_Fechas_vs_Otros_Examenes_Ordinario("1234", "A01", "5555", "2026-2027", "01", ordinario, parcial1, New SqlClient.SqlConnection(Cadena), "001", 1, True).Contains("parcial 1"), "el ordinario el día del parcial 1")
    End Sub

    Public Sub Consulta_PonderacionesxParcial_da_la_ponderacion_o_cero()
        Dim c As New Comunes
        Dim msg As String = ""
        ' The group with weightings yields six tables. RegresaValorPonderacionxParcial returns the
        ' weight of partial 2 as the text "50".
        Dim ds As DataSet = c.Consulta_PonderacionesxParcial_BD("2026-2027", "01", "A01", "1234", "5555", msg, "1234", Cadena)
        Igual(6, ds.Tables.Count, "tablas")
        Dim automatica As Boolean
        Igual("50", RegresaValorPonderacionxParcial(ds, 2, automatica), "ponderación del parcial 2")
        Dim parciales As New ArrayList
        ' ValidarPonderacionxNumeroParciales returns "" when the weights add to 100. It also fills
        ' parciales with each weighted partial, two here.
        Igual("", c.ValidarPonderacionxNumeroParciales(ds, parciales), "suma 100%")
        Igual(2, parciales.Count, "parciales ponderados")
        Igual(4, ds.Tables(5).Rows.Count, "calificaciones publicadas de la materia")
        ds = c.Consulta_PonderacionesxParcial_BD("2026-2027", "01", "Z99", "1234", "5555", msg, "1234", Cadena)
        ' For Z99, table 0 holds a count of 0, and the weight lookup returns a single space.
        Igual(0, CInt(ds.Tables(0).Rows(0).Item(0)), "sin ponderación registrada")
        Igual(" ", RegresaValorPonderacionxParcial(ds, 1, automatica), "sin ponderación")
    End Sub

    Public Sub Consulta_No_Recibo_da_los_recibos_del_profesor()
        Dim msg As String = ""
        ' Student 100004 is still returned, with DBNull in no_recibo. Another teacher number
        ' (9999) gives no rows.
        Dim DT As DataTable = New Comunes().Consulta_No_Recibo_BD("2026-2027", "01", "1234", msg, 12, 1, 5555, Cadena)
        Igual("R-0001", Renglon(DT, 100001)("no_recibo"), "recibo de 100001")
        Cierto(Renglon(DT, 100004)("no_recibo") Is DBNull.Value, "100004 sin recibo")
        Igual(0, New Comunes().Consulta_No_Recibo_BD("2026-2027", "01", "1234", msg, 12, 1, 9999, Cadena).Rows.Count, "otro profesor")
    End Sub

    Public Sub Catalogos_de_materias_ingles_y_plan()
        Dim c As New Comunes
        Dim DT As DataTable = c.Regresa_Claves_Ingles_TE(Cadena)
        Igual(1, DT.Rows.Count, "materias de inglés")
        Igual(4321, DT.Rows(0)("clave_materia"), "inglés")
        ' The optional subject key narrows the English catalogue, and 1234 is not English.
        Igual(0, c.Regresa_Claves_Ingles_TE(Cadena, "1234").Rows.Count, "1234 no es inglés")
        Dim plan As DataTable = c.Consulta_MateriasxPlaneEstudioxCarreraxPlan_TE("001", 2020, Cadena, "")
        Igual(2, plan.Rows.Count, "materias del plan")
        Dim inscripcion As DataRow = Grupo(0).Tables(6).Rows(0)
        ' The enrolment row comes from table 6 of the partial load. Subject 1234 is in the plan,
        ' so it is returned as is.
        Igual("1234", c.RegresaMateriaPlanEstudios("1234", inscripcion, c.Consulta_MateriasxPlaneEstudio_TE("001", 2020, Cadena)), "materia en el plan del alumno")
        Igual(0, c.Consulta_MateriasxPlaneEstudio_TE("001", 2019, Cadena).Rows.Count, "plan sin materias")
    End Sub

    Public Sub Datos_para_el_kardex_de_un_alumno()
        Dim c As New Comunes
        Igual("1234", c.Regresa_ListaClaves_Buscar_Kardex("1234", "A01", "2026-2027", "01", Cadena, "001", "001")(0), "claves a buscar")
        Dim modalidad As String = ""
        ' Student 100005 has one revalidated subject, and modalidad is filled by reference with
        ' "REVALIDACION".
        Dim lista As ArrayList = c.Regresa_Lista_Materias_Revalidadas("100005", "1234", "A01", Cadena, modalidad, "2026-2027", "01", "001", 5, 1, 2024, 2020, 2020, New ArrayList)
        Igual(1, lista.Count, "materia revalidada")
        Igual("REVALIDACION", modalidad, "modalidad")
        Igual(0, c.Regresa_Lista_Materias_Revalidadas("100001", "1234", "A01", Cadena, modalidad, "2026-2027", "01", "001", 1, 1, 2024, 2020, 2020, New ArrayList).Count, "sin revalidación")
        Igual(3, c.RegresaMateriaKardex_x_ClaveUnica_BD("100002", "1234", "001", 2020, 2024, Cadena, "").Rows.Count, "kardex de 100002")

        Dim calificaciones As Short = -1, calificacion As Short = -1, faltas As Short, x_materia As Short, promedios As Short
        Dim examen As Short = 1
        ' The outputs come back by reference: calificaciones counts exams from other cycles,
        ' calificacion is the ordinary grade, and faltas is taken from the absences table (table
        ' 7) passed in.
        c.Regresa_Datos_Necesarios_Kardex("100002", "1234", "2026-2027", "01", Cadena, 1, "001", 2020, calificaciones, calificacion, False, 3, 2024, faltas, Grupo(0).Tables(7), x_materia, 0, TIPOSEXAMEN_MEDICINA.ORD, examen, promedios)
        Igual(0S, calificaciones, "sin exámenes de otros ciclos")
        Igual(5S, calificacion, "calificación del ordinario")
        Igual(2S, faltas, "faltas")
        Igual(1S, x_materia, "materias contadas")
    End Sub

    Public Sub Crea_lPonderaciones_toma_a_quien_tuvo_grupo_ponderado_antes()
        ' The DataSet is built in memory with a single table. salida starts as "x" so the test can
        ' tell that the method cleared it to "" on success.
        Dim DS As New DataSet
        Dim DT As DataTable = DS.Tables.Add()
        DT.Columns.Add("clave_unica") : DT.Columns.Add("clave_materia") : DT.Columns.Add("calificacion")
        DT.Rows.Add("100001", "1234", "8")
        DT.Rows.Add("100002", "1234", "7")
        Dim msg As String = "", bloquear As String = "", salida As String = "x"
        Dim lista As ArrayList = New Comunes().Crea_lPonderaciones_Grupos_Periodo_Anterior(DS, msg, "009", 1, True, bloquear, "CONOCIDO", "L", salida)
        Igual("", salida, "sin error")
        ' Only 100002 had an earlier weighted group (B01) and is returned. 100001 is written into
        ' bloquear instead.
        Igual(1, lista.Count, "alumnos con grupo anterior ponderado")
        Igual("100002", CType(lista(0), DataRow)("clave_unica"), "100002 cursó B01")
        Igual("100001", bloquear, "a bloquear")
    End Sub

End Module
