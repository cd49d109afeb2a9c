''' <summary>Compartida's database functions against the stand-in (group Z99 of subject 1234).</summary>
Module CompartidaBDTests

    ''' <summary>Kardex rows of a student in group Z99, by exam type.</summary>
    Private Function Kardex(ByVal clave_unica As Integer) As DataTable
        ' Kardex reads the kardex table directly with its own parameterized query, so the checks
        ' below see what the Compartida calls actually left in the database. Ordering by
        ' clave_tipo_examen keeps both Tipos and Rows(0) stable when a student has several exam
        ' rows.
        Dim DT As New DataTable
        Using Ad As New SqlDataAdapter("SELECT clave_tipo_examen, numero_acta FROM kardex WHERE clave_unica = @clave_unica AND clave_grupo = 'Z99' ORDER BY clave_tipo_examen", Cadena)
            Ad.SelectCommand.Parameters.Add("@clave_unica", SqlDbType.Int).Value = clave_unica
            Ad.Fill(DT)
        End Using
        Return DT
    End Function

    ''' <summary>
    ''' Tipos joins the exam type keys in row order. For example, rows of types 1 and 3 give "1,3",
    ''' and an empty table gives "".
    ''' </summary>
    Private Function Tipos(ByVal DT As DataTable) As String
        Return String.Join(",", DT.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("clave_tipo_examen"))))
    End Function

    Public Sub Elimina_Calificaciones_Extra_Titulo_borra_lo_pedido_y_avisa_lo_que_no_existe()
        Dim msg As String = ""
        ' The last two Boolean arguments pick what to delete. The test expects True, False to
        ' remove the extraordinary (type 2) and leave the title (type 3), and True, True to remove
        ' both.
        Cierto(Compartida.Elimina_Calificaciones_Extra_Titulo_BD("100003", "2026-2027", "01", "1234", "Z99", New SqlConnection(Cadena), msg, "5555", True, False), "borra el extraordinario")
        Igual("3", Tipos(Kardex(100003)), "queda el título")
        ' Repeating the delete when no extraordinary row is left returns False and writes the
        ' error text into msg, which is passed by reference.
        Cierto(Not Compartida.Elimina_Calificaciones_Extra_Titulo_BD("100003", "2026-2027", "01", "1234", "Z99", New SqlConnection(Cadena), msg, "5555", True, False), "ya no hay extraordinario")
        Igual("Ocurriò un error al borrar el EXTRAORDINARIO", msg)

        ' These tests change the seeded rows, so each later check sees the deletions made by
        ' earlier calls. Here 100001 keeps only its ordinary row.
        Cierto(Compartida.Elimina_Calificaciones_Extra_Titulo_BD("100001", "2026-2027", "01", "1234", "Z99", New SqlConnection(Cadena), msg, "5555", True, True), "los dos")
        Igual("1", Tipos(Kardex(100001)), "solo queda el ordinario")
        ' An unknown student key makes the call return False rather than throw.
        Cierto(Not Compartida.Elimina_Calificaciones_Extra_Titulo_BD("999999", "2026-2027", "01", "1234", "Z99", New SqlConnection(Cadena), msg, "5555", False, True), "clave inexistente")
    End Sub

    Public Sub Actualiza_Fechas_Kardex_cambia_el_acta_o_dice_que_no_hubo_renglon()
        Dim msg As String = ""
        ' The Short result tells the outcomes apart. 1 means the row for exam type 1 was updated,
        ' and its numero_acta becomes "000999". 2 means no kardex row exists for the requested
        ' exam type, here 4.
        Igual(1S, Compartida.Actualiza_Fechas_Kardex_BD("100001", "2026-2027", "01", "1234", "Z99", 1, "prueba", msg, "2026-12-18", "000999", "2026-12-18", 2020, "001", 2024, New SqlConnection(Cadena), 12))
        Igual("000999", CStr(Kardex(100001).Rows(0)("numero_acta")))
        Igual(2S, Compartida.Actualiza_Fechas_Kardex_BD("100001", "2026-2027", "01", "1234", "Z99", 4, "prueba", msg, "2026-12-18", "000999", "2026-12-18", 2020, "001", 2024, New SqlConnection(Cadena), 12), "sin renglón de ese examen")
    End Sub

    Public Sub Consulta_Facultad_FE_trae_el_logotipo()
        Dim DT As DataTable = Compartida.Consulta_Facultad_FE(New SqlConnection(Cadena))
        ' The logo is decoded from the first row returned, and the seeded image is expected to be
        ' 8 pixels wide.
        Dim logo As Bitmap = Compartida.Carga_Imagen_Bitmap(DT.Rows(0))
        Igual(8, logo.Width)
    End Sub

    Public Sub Valida_Revalidaciones_Faltantes_pregunta_y_No_detiene_la_captura()
        ' The No answer is set before the call, for the question that
        ' Valida_Revalidaciones_Faltantes asks when students lack revalidations.
        Responder(DialogResult.No)
        Cierto(Not Compartida.Valida_Revalidaciones_Faltantes("2026-2027", "01", "1234", "Z99", 2020, "001", New SqlConnection(Cadena)))
        ' The last message must carry the count "[1]" and the key of the missing student.
        Cierto(Mensajes.Last().Contains("[1]") AndAlso Mensajes.Last().Contains("100004"), "nombra al alumno")
        ' Group A01 has nothing missing, so the call returns True.
        Cierto(Compartida.Valida_Revalidaciones_Faltantes("2026-2027", "01", "1234", "A01", 2020, "001", New SqlConnection(Cadena)), "grupo sin faltantes")
    End Sub

    Public Sub InsertaLogInscripciones_registra_la_salida()
        ' The returned DataSet must hold at least one row in table 0. The logged text is then read
        ' straight from log_calificaciones.
        Dim DS As DataSet = Compartida.InsertaLogInscripciones_BD("2026-2027", "01", Cadena, "Salio sin terminar", 2020, "001", "prueba", "Z99", "1234", 0)
        Cierto(DS IsNot Nothing AndAlso DS.Tables(0).Rows.Count > 0, "responde con un renglón")
        Dim DT As New DataTable
        Using Ad As New SqlDataAdapter("SELECT error FROM log_calificaciones WHERE clave_grupo = @grupo", Cadena)
            ' The Char(3) parameter matches the three-character group key. DT.Rows(0) below
            ' assumes the Z99 log row is the first one returned.
            Ad.SelectCommand.Parameters.Add("@grupo", SqlDbType.Char, 3).Value = "Z99"
            Ad.Fill(DT)
        End Using
        Igual("Salio sin terminar", CStr(DT.Rows(0)(0)))
    End Sub

End Module
