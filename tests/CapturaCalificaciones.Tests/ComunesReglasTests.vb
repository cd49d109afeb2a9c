''' <summary>The grade rules of ComunesCalif.Comunes that the capture screens rest on.</summary>
Module ComunesReglasTests

    ''' <summary>
    ''' One Comunes instance serves every rule below, and all input tables are built in memory.
    ''' </summary>
    Private ReadOnly R As New Comunes()

    ''' <summary>
    ''' Columns added by name only are String columns, so every value, dates included, is stored as
    ''' text.
    ''' </summary>
    Private Function Tabla(ByVal columnas As String, ParamArray ByVal filas As Object()()) As DataTable
        Dim dt As New DataTable
        For Each col As String In columnas.Split(","c)
            dt.Columns.Add(col)
        Next
        For Each fila As Object() In filas
            dt.Rows.Add(fila)
        Next
        Return dt
    End Function

    Private Function Ponderaciones(ByVal ParamArray filas As Object()()) As DataSet
        Dim d As New DataSet
        ' The weightings go in as table 0 of a new DataSet, the shape that
        ' ValidarPonderacionxNumeroParciales reads.
        d.Tables.Add(Tabla("numero_parcial,ponderacion,es_fraccion", filas))
        Return d
    End Function

    Public Sub Formatear_Calificacion_WEB_da_el_formato_o_rechaza_con_menos_uno()
        ' fmt fixes career "020", the ordinary exam and two True flags. Numbers come out with two
        ' integer digits and one decimal: 8.5 gives "08.5" and 0 gives "00.0". Letter codes are
        ' trimmed and upper-cased.
        Dim fmt = Function(c As String) R.Formatear_Calificacion_WEB(c, "020", Comunes.TIPOSEXAMEN_MEDICINA.ORDINARIO, True, True)
        Igual("08.5", fmt("8.5"))
        Igual("10.0", fmt("10"))
        Igual("00.0", fmt("0"))
        Igual("SD", fmt(" sd "))
        Igual("NP", fmt("np"))
        Igual("AC", fmt("AC"))
        ' Anything that is not a grade from 0 to 10 with a dot decimal, or Nothing, gives "-1".
        Igual("-1", fmt("10.5"), "más de 10")
        Igual("-1", fmt("-1"), "negativo")
        Igual("-1", fmt("8,5"), "coma")
        Igual("-1", fmt("X"), "texto")
        Igual("-1", fmt(Nothing), "sin valor")
        ' Validar_Calificacion_Numerica accepts both a Double and a String.
        Cierto(R.Validar_Calificacion_Numerica(8.5), "un Double como el de Laboratorio")
        Cierto(Not R.Validar_Calificacion_Numerica("8a"), "letras")
    End Sub

    Public Sub Tipos_SD_segun_la_calificacion_y_la_modalidad()
        ' With no modality given, the type follows the grade: a pass or AC gives EO, 5.5 gives EE,
        ' 4.5 or NP gives ET, SD gives RM, and blank gives NA.
        Igual("EO", R.Regresa_TipoSDxCalificacion("08.0", Nothing))
        Igual("EO", R.Regresa_TipoSDxCalificacion("AC", Nothing))
        Igual("EE", R.Regresa_TipoSDxCalificacion("05.5", Nothing))
        Igual("ET", R.Regresa_TipoSDxCalificacion("04.5", Nothing))
        Igual("ET", R.Regresa_TipoSDxCalificacion("NP", Nothing))
        Igual("RM", R.Regresa_TipoSDxCalificacion("SD"))
        Igual("NA", R.Regresa_TipoSDxCalificacion(" ", Nothing), "sin calificación")
        ' A modality that is given wins over the grade: 08.0 with 2 gives EE.
        Igual("EE", R.Regresa_TipoSDxCalificacion("08.0", 2), "la modalidad registrada manda")
        ' DBNull and an unknown code such as 9 both map to "".
        Igual("", R.Regresa_CadenaTipoSD(DBNull.Value))
        Igual("", R.Regresa_CadenaTipoSD(9))
        ' Derecho: with every partial the grade decides; without them a pass goes to the extraordinary.
        Igual("EO", R.Regresa_Modalidad_SD_DERECHO("08.0", True, 2019, 3, "08.0"))
        ' With no partials in plan 2019, even a pass of 08.0 is sent to EE.
        Igual("EE", R.Regresa_Modalidad_SD_DERECHO("08.0", False, 2019, 0, "08.0"))
        Igual("ET", R.Regresa_Modalidad_SD_DERECHO("04.0", False, 2019, 0, "04.0"))
    End Sub

    Public Sub Columnas_de_faltas_solo_en_parciales()
        ' In partial capture, odd column indexes hold absences and even ones hold grades. Ordinary
        ' capture (True) has no absence columns.
        Cierto(R.Es_Faltas(3, False), "impar en parcial: faltas")
        Cierto(Not R.Es_Faltas(4, False), "par en parcial: calificación")
        Cierto(Not R.Es_Faltas(9, True), "el ordinario no tiene faltas")
        Cierto(R.Es_Parcial(False) AndAlso Not R.Es_Parcial(True), "Es_Parcial")
    End Sub

    Public Sub Parciales_del_alumno_suma_cuenta_y_llena_el_renglon()
        ' Rows of type 8 are partials and the type 9 row is not counted. For student 100, n1
        ' counts both partials, while suma (8.0) and n2 use only the numeric 08.0, so SD is
        ' skipped.
        Dim parciales = Tabla("clave_unica,clave_tipo_examen,numero_parcial,calificacion,faltas",
                              {"100", "8", "1", "08.0", "2"}, {"100", "8", "2", "SD", "5"}, {"100", "9", "9", "07.0", "0"},
                              {"200", "8", "1", "06.0", "0"})
        Dim suma As Double, n1, n2 As Short
        R.Busca_DatosParciales_DERECHOxClaveUnica(parciales, "100", suma, n1, n2)
        Igual(8.0, suma)
        Igual(2S, n1, "parciales del alumno")
        Igual(1S, n2, "con calificación numérica")

        ' The grid row has parcialN and faltasN columns, which are filled for each partial found
        ' for the student.
        Dim grid = Tabla("numero,clave_unica,parcial1,faltas1,parcial2,faltas2")
        Dim renglon As DataRow = grid.NewRow
        Dim existen As Boolean = False
        Dim contador As Short = 7
        renglon = R.Busca_Faltas_Calificaciones_ParcialesxClaveUnica2(parciales, "100", renglon, Comunes.TIPOSEXAMEN_MEDICINA.P2, existen, suma, contador, n2, "020", False, , , 2019, "301")
        Igual("08.0", renglon("parcial1"))
        Igual("5", renglon("faltas2"))
        ' contador came in as 7 and ends at 2 after the student's rows are read.
        Igual(2S, contador, "el contador empieza de nuevo")
        Cierto(existen, "el parcial 2 ya tiene calificación")
        existen = False
        ' The optional arguments are left out here. Student 200 has no partial 2, so existen stays
        ' False.
        R.Busca_Faltas_Calificaciones_ParcialesxClaveUnica2(parciales, "200", grid.NewRow, Comunes.TIPOSEXAMEN_MEDICINA.P2, existen, suma, contador, n2, "020", False)
        Cierto(Not existen, "el parcial 2 del otro alumno está vacío")
    End Sub

    Public Sub Kardex_extraordinario_y_reprobados()
        Dim kardex = Tabla("clave_unica,clave_materia,clave_tipo_examen,calificacion",
                           {"100", "478", "1", "05.0"}, {"100", "478", "2", "07.0"}, {"200", "478", "1", "09.0"}, {"300", "999", "1", "04.0"})
        Dim extra, reprobada As Boolean
        ' The key "0478" with a leading zero still matches subject 478 in the kardex.
        Dim claves As New ArrayList From {"0478"}
        ' Student 100 failed type 1 (05.0) and has a type 2 row (07.0). The extraordinary grade is
        ' returned and both by-reference flags are set.
        Dim k = Function(cu As String) R.Busca_Calif_Kardex_Extra_ClaveUnica(kardex, extra, reprobada, 0, 0, "009", 3, 0, claves, "", cu, 2019, "301", 2019)
        Igual("07.0", k("100"))
        Cierto(extra AndAlso reprobada, "reprobó el ordinario y tiene extraordinario")
        ' The flags are reset by hand so that each student's check starts from False.
        extra = False : reprobada = False
        Igual("", k("200"))
        Cierto(Not extra AndAlso Not reprobada, "aprobó")
        ' Student 300's failed row belongs to subject 999, so reprobada stays False.
        k("300")
        Cierto(Not reprobada, "otra materia no cuenta")
    End Sub

    Public Sub Fechas_dentro_del_ciclo_y_en_orden()
        Dim ciclos = Tabla("clave_ciclo_escolar,periodo,fecha_inicio,fecha_fin",
                           {"2011-2012", "S1", New Date(2011, 8, 1), New Date(2011, 12, 20)},
                           {"2011-2012", "S2", New Date(2012, 1, 9), New Date(2012, 6, 15)})
        ' 13:00 on the last day of S1 is still accepted.
        Igual("", R.Valida_Fecha(New Date(2011, 12, 20, 13, 0, 0), ciclos, "2011-2012", "S1", " ENTREGA."), "último día")
        Dim fuera As String = R.Valida_Fecha(New Date(2012, 1, 10), ciclos, "2011-2012", "S1", " APLICACIÓN DEL EXAMEN.")
        ' A date outside the cycle gives a message that ends with the label passed in. An unknown
        ' cycle gives "No se encontraron". A Nothing table gives "".
        Cierto(fuera.Contains("fuera del ciclo") AndAlso fuera.EndsWith("FECHA DE APLICACIÓN DEL EXAMEN."), fuera)
        Cierto(R.Valida_Fecha(New Date(2012, 1, 10), ciclos, "2013-2014", "S1", " X.").Contains("No se encontraron"), "ciclo sin fechas")
        Igual("", R.Valida_Fecha(New Date(2030, 1, 1), Nothing, "2011-2012", "S1", " X."), "sin tabla no hay con qué comparar")
        ' Equal dates pass. A delivery earlier than the application gives a message that uses the
        ' trimmed labels.
        Igual("", R.Compara_Fecha(New Date(2011, 9, 1), " APLICACIÓN ", New Date(2011, 9, 1), " ENTREGA "))
        Igual("La FECHA DE ENTREGA no puede ser anterior a la FECHA DE APLICACIÓN.", R.Compara_Fecha(New Date(2011, 9, 2), " APLICACIÓN ", New Date(2011, 9, 1), " ENTREGA "))
    End Sub

    Public Sub Ponderacion_del_kardex_suma_cien_y_lista_los_parciales()
        Dim lista As New ArrayList
        ' Partial 4, with weight 0, is left out of the list. 30+30 reads as under 100%, and 60+50
        ' as exceeding it.
        Igual("", R.ValidarPonderacionxNumeroParciales(Ponderaciones({"1", "30", "0"}, {"2", "30", "0"}, {"3", "40", "0"}, {"4", "0", "0"}), lista))
        Igual("1,2,3", String.Join(",", lista.ToArray()), "parciales ponderados")
        Cierto(R.ValidarPonderacionxNumeroParciales(Ponderaciones({"1", "30", "0"}, {"2", "30", "0"}), lista).Contains("menos de 100%"))
        Cierto(R.ValidarPonderacionxNumeroParciales(Ponderaciones({"1", "60", "0"}, {"2", "50", "0"}), lista).Contains("exceder"))
        ' Rows marked as fractions (es_fraccion 1) pass when their values are equal, 3 and 3 here.
        Igual("", R.ValidarPonderacionxNumeroParciales(Ponderaciones({"1", "3", "1"}, {"2", "3", "1"}), lista), "fracciones iguales")
        ' Only zero weights, or a Nothing DataSet, give the "not found" message.
        Igual("No fué encontrada la ponderación registrada.", R.ValidarPonderacionxNumeroParciales(Ponderaciones({"0", "0", "0"}), lista))
        Igual("No fué encontrada la ponderación registrada.", R.ValidarPonderacionxNumeroParciales(Nothing, lista))
    End Sub

    Public Sub Materias_de_Derecho_y_del_plan_del_alumno()
        Cierto(R.ValidaCarreras_DERECHO_2019(2019, "301") AndAlso Not R.ValidaCarreras_DERECHO_2019(2009, "301"), "plan 2019")
        Dim un_examen = Tabla("clave_materia", {"0478"}, {"520"})
        ' Subject keys are compared as numbers, so "0478" matches "478". A Nothing table returns
        ' False.
        Cierto(R.ValidaMateriasExcepciones_DERECHO_2019(un_examen, "478"), "misma clave con ceros")
        Cierto(Not R.ValidaMateriasExcepciones_DERECHO_2019(un_examen, "479"), "otra materia")
        Cierto(Not R.ValidaMateriasExcepciones_DERECHO_2019(Nothing, "478"), "sin tabla")

        Dim plan = Tabla("clave_materia", {"1230"}, {"1500"})
        Dim inscripciones = Tabla("clave_unica,clave_materia_insertar", {"100", "1500"}, {"200", "9999"})
        ' A subject in the plan is returned as is. Otherwise the enrolment's
        ' clave_materia_insertar is returned if it is in the plan, and "" if it is not.
        Igual("1230", R.RegresaMateriaPlanEstudios("1230", inscripciones.Rows(0), plan))
        Igual("1500", R.RegresaMateriaPlanEstudios("7777", inscripciones.Rows(0), plan), "la equivalente")
        Igual("", R.RegresaMateriaPlanEstudios("7777", inscripciones.Rows(1), plan), "no está en su plan")
    End Sub

    Public Sub Nivel_de_servicio_social_y_parciales_del_grupo()
        Dim nivel As Short = 9
        ' An empty table returns True with level 0, and a Nothing table returns False.
        Cierto(R.Regresa_NivelServicioSocial(Tabla("nivel"), nivel) AndAlso nivel = 0, "materia que no es servicio social")
        Cierto(R.Regresa_NivelServicioSocial(Tabla("nivel", {"2"}), nivel) AndAlso nivel = 2, "nivel 2")
        Cierto(Not R.Regresa_NivelServicioSocial(Nothing, nivel), "sin tabla")
        Dim ds As New DataSet
        ds.Tables.Add(Tabla("x"))
        ' Regresa_HayParciales reads table 1 of the DataSet. Only rows of type 8 count as
        ' partials, and a partial count of 0 always gives NO_HAY.
        ds.Tables.Add(Tabla("clave_unica,clave_tipo_examen", {"100", "9"}))
        Igual(Comunes.HAY_PARCIALES.NO_HAY, R.Regresa_HayParciales(ds, 3), "solo promedios")
        ds.Tables(1).Rows.Add("100", "8")
        Igual(Comunes.HAY_PARCIALES.SI_HAY, R.Regresa_HayParciales(ds, 3))
        Igual(Comunes.HAY_PARCIALES.NO_HAY, R.Regresa_HayParciales(ds, 0), "materia sin parciales")
    End Sub

End Module
