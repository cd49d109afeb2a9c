''' <summary>Compartida's rules that the dialogs and the save jobs rest on.</summary>
Module CompartidaTests

    ''' <summary>
    ''' Borrar starts both by-reference flags at True and lets Regresa_Examen_Borrar clear the ones
    ''' that need no deletion. The result is written as two letters: "E" or "-" for the
    ''' extraordinary, then "T" or "-" for the title. For example, "-T" means only the title is
    ''' deleted.
    ''' </summary>
    Private Function Borrar(ByVal anterior As String, ByVal actual As String) As String
        Dim extra As Boolean = True
        Dim titulo As Boolean = True
        Compartida.Regresa_Examen_Borrar(anterior, actual, extra, titulo, "100", "2011-2012", "S1", "002", "1230", "0", 2019, "301", 2019, Nothing)
        Return IIf(extra, "E", "-") & IIf(titulo, "T", "-")
    End Function

    Public Sub Regresa_Examen_Borrar_segun_a_que_examen_llevaba_cada_calificacion()
        ' The expected cases show the ranges used. 5 to 5.9 counts as extraordinary; below 5, NP,
        ' SD and NA count as title. Moving from one of these to a pass deletes both exams. Moving
        ' down a level deletes the one left behind.
        Igual("ET", Borrar("5.5", "8"), "extra a aprobado: borra los dos")
        Igual("ET", Borrar("SD", "AC"), "título a aprobado: borra los dos")
        Igual("-T", Borrar("3", "5.2"), "título a extra: borra el título")
        Igual("E-", Borrar("5", "NP"), "extra a título: borra el extra")
        Igual("--", Borrar("5.2", "5.9"), "sigue en extra")
        Igual("--", Borrar("NA", "4"), "sigue en título")
        ' When the previous grade was a pass or empty, there was never an extra or title exam, so
        ' both flags are cleared.
        Igual("--", Borrar("9", "4"), "antes aprobado: no hay qué borrar")
        Igual("--", Borrar("", "5"), "antes vacío")
    End Sub

    Public Sub Validar_No_Acta_pide_el_acta_solo_en_ordinario()
        Dim tb As New TextBox With {.Text = ""}
        Dim chb As New CheckBox With {.CheckState = CheckState.Checked}
        Dim existen As Boolean = True
        Dim acta As String = "previa"
        ' With the last argument False (partial capture), the method returns True without looking
        ' at the textbox or checkbox.
        Cierto(Compartida.Validar_No_Acta(tb, existen, acta, chb, False), "parcial: siempre pasa")

        Mensajes.Clear()
        ' OK is set as the answer to the warning shown for a checked box with an empty acta.
        Responder(DialogResult.OK)
        Cierto(Not Compartida.Validar_No_Acta(tb, existen, acta, chb, True), "marcada y vacía")
        Cierto(Mensajes.Any(Function(m) m.Contains("numero de acta")), "avisa que falta el acta")

        ' With the box checked, a filled acta is copied into the by-reference acta variable.
        tb.Text = "A-1234"
        Cierto(Compartida.Validar_No_Acta(tb, existen, acta, chb, True) AndAlso acta = "A-1234", "toma el acta")

        ' With the box unchecked, a two-character text sets existen to False and leaves acta
        ' untouched.
        chb.CheckState = CheckState.Unchecked
        tb.Text = "12"
        acta = "previa"
        Cierto(Compartida.Validar_No_Acta(tb, existen, acta, chb, True), "sin marcar pasa")
        Cierto(Not existen AndAlso acta = "previa", "un acta de menos de tres caracteres no cuenta")
    End Sub

    Public Sub Crea_Lista_Inicial2_toma_calificacion_y_faltas_de_cada_alumno()
        Dim dt As New DataTable
        For Each col As String In "numero,clave_unica,nombre_alumno,prom_par,reg_adm_pp,parcial,faltas".Split(","c)
            dt.Columns.Add(col)
        Next
        dt.Rows.Add("1", "100", "ANA", "08.0", "EO", "07.5", "3")
        dt.Rows.Add("2", "200", "LUIS", "", "", "", "")
        ' The grid is put on a shown form so that it binds to its DataSource and builds its rows.
        ' A DataGridView without a binding context has no rows to read.
        Dim forma As New Form
        Dim dgv As New DataGridView With {.AllowUserToAddRows = False, .DataSource = dt}
        forma.Controls.Add(dgv)
        forma.Show()

        ' Column index 5 is "parcial", and the absences are read from the next column, "faltas",
        ' as a Short. An empty grade is stored as a single space.
        Dim lista As ArrayList = Compartida.Crea_Lista_Inicial2(Nothing, dgv, 5, False, "015", False, False, False, 2019, "3"c)
        Igual(2, lista.Count)
        Dim ana As Compartida.CALXALUMNO = lista(0)
        Igual("07.5", ana.calificacion, "parcial")
        Igual(3S, ana.falta, "faltas a la derecha")
        Igual(" ", CType(lista(1), Compartida.CALXALUMNO).calificacion, "vacía")

        ' Ordinary capture in Derecho reads the partial average two columns to the left, and a
        ' second pass replaces each student where it was.
        lista = Compartida.Crea_Lista_Inicial2(lista, dgv, 5, True, "020", False, False, False, 2019, "3"c)
        Igual(2, lista.Count)
        ana = lista(0)
        ' prom_par and ra_prom_par come from columns 3 and 4. A student with no average gets "NA",
        ' and the grade is left empty.
        Igual("08.0", ana.prom_par)
        Igual("EO", ana.ra_prom_par)
        Igual("", ana.calificacion)
        Igual("NA", CType(lista(1), Compartida.CALXALUMNO).ra_prom_par, "sin promedio")

        Dim vacia As New DataGridView
        ' A grid with no rows returns the same list instance, not a new one.
        Cierto(Compartida.Crea_Lista_Inicial2(lista, vacia, 5, False, "015", False, False, False, 2019, "3"c) Is lista, "sin datos deja la lista")
    End Sub

    Public Sub Valida_Clave_Ingles_encuentra_la_materia_aun_con_una_sola()
        Dim dt As New DataTable
        dt.Columns.Add("clave_materia")
        dt.Rows.Add("4321")
        ' A table with a single English subject row is enough for the key to be found.
        Cierto(Compartida.Valida_Clave_Ingles("4321", dt), "una sola materia de inglés")
        Cierto(Not Compartida.Valida_Clave_Ingles("1234", dt), "otra materia")
    End Sub

End Module
