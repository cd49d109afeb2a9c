''' <summary>The capture screen's jobs on group C67 of subject 1234 (3 partials), as the grades system opens it.</summary>
Module FCapturaCalificacionesTests

    ''' <summary>Opens the screen for partial n (0 = ordinary capture) and shows it.</summary>
    Private Function Abrir(ByVal parcial As Short, Optional ByVal facultad As String = "015", Optional ByVal tipo As Short = 1, Optional ByVal caso As Short = 0, Optional ByVal grupo As String = "C67") As FCapturaCalificaciones
        ' Same call as the laboratory form's, except that the group can vary (A01 in the save
        ' tests) and caso is the last argument, with no 0 before it.
        Dim f As New FCapturaCalificaciones(Cadena, "2026-2027", "01", "1234", grupo, "5555", "captura", CType(IIf(parcial = 0, tipo, parcial), Comunes.TIPOSEXAMEN_MEDICINA), _
                                            "Materia de Ejemplo", "Profesor de Ejemplo", "7-8", 1, 3, parcial = 0, "001", 2020, facultad, "1"c, New ArrayList, "Profesores", caso)
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    Private Function Consulta(ByVal sql As String) As DataTable
        Dim DT As New DataTable
        Using Ad As New SqlDataAdapter(sql, Cadena)
            Ad.Fill(DT)
        End Using
        Return DT
    End Function

    Private Function Columna(ByVal dgv As DataGridView, ByVal nombre As String, ByVal renglones As Integer) As String
        ' Joins the trimmed values of the first n rows with commas, so a blank cell leaves an
        ' empty slot: ",,,8" means rows 0 to 2 are blank and row 3 holds 8.
        Return String.Join(",", dgv.Rows.Cast(Of DataGridViewRow).Take(renglones).Select(Function(r) Convert.ToString(r.Cells(nombre).Value).Trim))
    End Function

    Public Sub Abre_el_grupo_en_el_parcial_pedido()
        Dim f As FCapturaCalificaciones = Abrir(2)
        Igual(5, f.dgv_datos.Rows.Count, "alumnos")
        Igual("parcial2", f.dgv_datos.CurrentCell.OwningColumn.Name, "se captura el parcial 2")
        ' Saved partial grades read back with padding, hence Trim.
        Igual("8", CStr(f.dgv_datos.Rows(0).Cells("parcial1").Value).Trim, "parcial 1 guardado")
        Cierto(f.dgv_datos.Columns("parcial1").ReadOnly AndAlso Not f.dgv_datos.Columns("parcial2").ReadOnly, "solo el parcial 2 se edita")
        Cierto(Not f.dgv_datos.Columns("calificacion").Visible, "sin columna de ordinario")
        Igual(1.0, f.Opacity, "visible")
    End Sub

    Public Sub Captura_por_teclado_sigue_el_renglon_y_pasa_a_las_faltas()
        Dim f As FCapturaCalificaciones = Abrir(2)
        ' No click: the current cell already sits on row 0 of parcial2, so the three grades fill
        ' rows 0, 1 and 2.
        Teclear(f.dgv_datos, "8" & vbCr & "7" & vbCr & "6" & vbCr)
        Igual("08.0,07.0,06.0", Columna(f.dgv_datos, "parcial2", 3), "formateada, una por alumno")
        Cierto(f.b_guardar.Enabled, "hay cambios que guardar")
        ' 12 goes to row 3 and is rejected; "9" is typed into row 4 with no Enter.
        Teclear(f.dgv_datos, "12" & vbCr & "9")
        ' The Down arrow commits the pending 9 just as Enter would.
        Pulsar(f.dgv_datos, Keys.Down)
        Igual("", f.dgv_datos.Rows(3).Cells("parcial2").Value, "mayor que 10: rechazada")
        Igual("09.0", f.dgv_datos.Rows(4).Cells("parcial2").Value, "confirmada con la flecha")
        ' After the last student, the current cell moves to faltas2 on row 0.
        Igual("faltas2", f.dgv_datos.CurrentCell.OwningColumn.Name, "tras el último alumno, las faltas")
        Responder(DialogResult.OK)
        ' Absences take numbers only; the rejected cell stays empty.
        Teclear(f.dgv_datos, "x" & vbCr)
        Cierto(Mensajes.Last.Contains("Solamente se Permiten Números"), "faltas no numéricas")
        Igual("", f.dgv_datos.Rows(0).Cells("faltas2").Value)
        Teclear(f.dgv_datos, "3" & vbCr)
        Igual("3", f.dgv_datos.Rows(0).Cells("faltas2").Value, "tras el aviso se teclea de nuevo")
    End Sub

    ''' <summary>On group A01, whose partial 2 has only 100004's grade, saved and not published.</summary>
    Public Sub Guardar_escribe_el_parcial_y_al_reabrir_vuelve_con_fechas_y_clases()
        Dim f As FCapturaCalificaciones = Abrir(2, grupo:="A01")
        ' Rows 0 to 2 are blank, and row 3 (100004) holds its saved, unpublished 8, which is not
        ' reformatted to "08.0".
        Igual(",,,8", Columna(f.dgv_datos, "parcial2", 4), "lo guardado sin publicar")
        Teclear(f.dgv_datos, "7" & vbCr & "6" & vbCr & "5" & vbCr)
        f.chb_no_faltas.Checked = True
        ' The class count is written on every saved row, as the final query shows.
        f.tb_no_clases.Text = "26"
        ' An unchecked application date makes the first save stop with a message.
        f.dtp_fecha_aplicacion.Checked = False
        Responder(DialogResult.OK)
        f.b_guardar.PerformClick()
        Cierto(Mensajes.Last.Contains("FECHA DE APLICACIÓN"), "falta la fecha")
        f.dtp_fecha_aplicacion.Checked = True : f.dtp_fecha_aplicacion.Value = #11/2/2026#
        f.dtp_fecha_entrega.Checked = True : f.dtp_fecha_entrega.Value = #11/5/2026#
        f.b_guardar.PerformClick()
        ' After saving, the saved cells are locked and save is disabled.
        Cierto(f.dgv_datos.Rows(0).Cells("parcial2").ReadOnly AndAlso Not f.b_guardar.Enabled, "lo guardado se bloquea")
        f = Abrir(2, grupo:="A01")
        Igual("07.0,06.0,05.0,8", Columna(f.dgv_datos, "parcial2", 4), "al reabrir")
        Cierto(f.dtp_fecha_aplicacion.Checked AndAlso f.dtp_fecha_aplicacion.Value.Date = #11/2/2026# AndAlso f.dtp_fecha_entrega.Value.Date = #11/5/2026#, "las fechas guardadas")
        Igual("26", f.tb_no_clases.Text, "las clases")
        ' Three Enters walk past rows 0 to 2 keeping their grades; on row 3, "5" and a backspace
        ' leave the cell empty and Enter commits the empty value; then 9 goes to row 4.
        Teclear(f.dgv_datos, vbCr & vbCr & vbCr & "5" & ChrW(8) & vbCr & "9" & vbCr)
        f.b_guardar.PerformClick()
        Dim DT As DataTable = Consulta("SELECT clave_unica, calificacion, publicada, no_clases FROM alumnos_parciales WHERE clave_grupo = 'A01' AND numero_parcial = 2 ORDER BY clave_unica")
        ' Rows 0 to 2 keep their grades, 100004's row is deleted because its cell was emptied, and
        ' 100005 is added as "09.0", all unpublished and with 26 classes.
        Igual("100001 07.0 0 26,100002 06.0 0 26,100003 05.0 0 26,100005 09.0 0 26", String.Join(",", DT.Rows.Cast(Of DataRow).Select(Function(r) r(0) & " " & CStr(r(1)).Trim & " " & r(2) & " " & r(3))), "uno más; los demás se quedan; la que se vació se borra")
    End Sub

    Public Sub Guardar_no_cambia_lo_publicado_y_lo_avisa()
        Dim f As FCapturaCalificaciones = Abrir(2)
        ' Row 0 is 100001, whose partial 2 is already published.
        Teclear(f.dgv_datos, "5" & vbCr)
        Responder(DialogResult.OK)
        f.b_guardar.PerformClick()
        ' The save names every student it could not write.
        Cierto(Mensajes.Last.Contains("NO fué posible guardar las calificaciones de: 100001"), "avisa de quien tiene el parcial publicado")
        Igual("9", CStr(Consulta("SELECT calificacion FROM alumnos_parciales WHERE clave_grupo = 'C67' AND numero_parcial = 2 AND clave_unica = 100001").Rows(0)(0)).Trim, "lo publicado se queda")
    End Sub

    Public Sub Salir_y_cerrar_piden_confirmacion()
        Dim f As FCapturaCalificaciones = Abrir(2)
        ' No answer is set up: the first Close is cancelled without a question.
        f.Close()
        Cierto(f.Visible, "el primer cierre se cancela")
        Responder(DialogResult.No)
        f.Close()
        Cierto(f.Visible AndAlso Mensajes.Last.Contains("Está seguro que desea SALIR"), "se pregunta y se queda")
        Clic(f.dgv_datos, 0, "parcial2")
        Teclear(f.dgv_datos, "8" & vbCr)
        ' With an unsaved grade, the first question is the reminder to save, and No keeps the form
        ' open.
        Responder(DialogResult.No)
        f.b_salir.PerformClick()
        Cierto(f.Visible AndAlso Mensajes.Last.Contains("GUARDAR los cambios"), "con cambios sin guardar pregunta a la primera y se queda")
        Responder(DialogResult.Yes)
        f.b_salir.PerformClick()
        Cierto(f.IsDisposed OrElse Not f.Visible, "sale")
    End Sub

    Public Sub Clic_en_un_alumno_bloqueado_dice_por_que()
        Consulta("UPDATE ciclo_escolar SET pagos_captura_parciales = 1 WHERE periodo = '01'")
        Try
            Dim f As FCapturaCalificaciones = Abrir(2)
            Dim moroso As DataGridViewCell = f.dgv_datos.Rows(4).Cells("parcial2")
            Igual(Color.OrangeRed, moroso.Style.BackColor, "100067 no ha pagado")
            ' The debtor's cell is locked as well as coloured.
            Cierto(moroso.ReadOnly, "bloqueado")
            Igual(Color.Yellow, f.dgv_datos.Rows(3).Cells("parcial2").Style.BackColor, "100004 tiene prórroga")
            Responder(DialogResult.OK)
            Clic(f.dgv_datos, 4, "parcial2")
            ' The message gives both the regulation and the grade already stored for that student.
            Cierto(Mensajes.Last.Contains("Artículo 14") AndAlso Mensajes.Last.Contains("El alumno 100067 Tiene Calificacion : 6"), "el reglamento y la calificación guardada")
        Finally
            Consulta("UPDATE ciclo_escolar SET pagos_captura_parciales = 0 WHERE periodo = '01'")
        End Try
    End Sub

    Public Sub Calcular_promedia_los_parciales_de_quien_los_tiene_todos()
        Dim f As FCapturaCalificaciones = Abrir(0, caso:=4)
        Igual("calificacion", f.dgv_datos.CurrentCell.OwningColumn.Name, "se captura el ordinario")
        ' Ordinary capture shows the calculate button and hides the absences columns.
        Cierto(f.b_calcular.Visible AndAlso Not f.dgv_datos.Columns("faltas1").Visible, "ordinario con cálculo, sin faltas")
        Responder(DialogResult.Yes)
        Responder(DialogResult.OK)
        f.b_calcular.PerformClick()
        ' 8 + 9 + 10 = 27, divided by 3 is 9, stored as "09.0".
        Igual("09.0", f.dgv_datos.Rows(0).Cells("calificacion").Value, "promedio de 8, 9 y 10")
        Igual("06.0", f.dgv_datos.Rows(1).Cells("calificacion").Value, "promedio de 6, 7 y 5")
        Cierto(Mensajes.Last.Contains("NO tienen TODOS los PARCIALES"), "avisa de 100004")
        ' 100004 is missing a partial, so its cell stays blank.
        Igual("", Convert.ToString(f.dgv_datos.Rows(3).Cells("calificacion").Value).Trim, "a 100004 le faltan parciales")
        f.dtp_fecha_aplicacion.Checked = True : f.dtp_fecha_aplicacion.Value = #12/10/2026#
        f.dtp_fecha_entrega.Checked = True : f.dtp_fecha_entrega.Value = #12/14/2026#
        f.b_guardar.PerformClick()
        Dim DT As DataTable = Consulta("SELECT clave_unica, calificacion, estado_materia FROM kardex WHERE clave_grupo = 'C67' AND clave_tipo_examen = 1 ORDER BY clave_unica")
        ' Kardex gets one row per averaged student, all with state A; 100004 has none.
        Igual("100001 09.0 A,100002 06.0 A,100003 09.0 A,100067 06.0 A", String.Join(",", DT.Rows.Cast(Of DataRow).Select(Function(r) r(0) & " " & CStr(r(1)).Trim & " " & r(2))), "el ordinario en el kardex")
    End Sub

    Public Sub Guardar_el_ordinario_pide_el_acta_y_la_conserva()
        Dim f As FCapturaCalificaciones = Abrir(0)
        Teclear(f.dgv_datos, "8" & vbCr)
        ' Ticking the certificate box shows tb_no_acta, and a save with it empty is refused.
        Clic(f.chb_no_acta)
        f.dtp_fecha_aplicacion.Checked = True : f.dtp_fecha_aplicacion.Value = #12/10/2026#
        f.dtp_fecha_entrega.Checked = True : f.dtp_fecha_entrega.Value = #12/14/2026#
        Responder(DialogResult.OK)
        f.b_guardar.PerformClick()
        Cierto(f.tb_no_acta.Visible AndAlso Mensajes.Last.Contains("capture el numero de acta"), "sin acta no guarda")
        f.tb_no_acta.Text = "000777"
        f.b_guardar.PerformClick()
        ' Reopening shows the box with the saved certificate number.
        f = Abrir(0)
        Cierto(f.tb_no_acta.Visible AndAlso f.tb_no_acta.Text = "000777", "el acta guardada")
        ' Enter skips row 0, and 9 goes to row 1.
        Teclear(f.dgv_datos, vbCr & "9" & vbCr)
        f.b_guardar.PerformClick()
        Dim DT As DataTable = Consulta("SELECT clave_unica, calificacion, numero_acta FROM kardex WHERE clave_grupo = 'C67' AND clave_tipo_examen = 1 AND clave_unica IN (100001, 100002) ORDER BY clave_unica")
        ' The second save keeps the certificate number on both rows, even though it was not typed
        ' again.
        Igual("100001 08.0 000777,100002 09.0 000777", String.Join(",", DT.Rows.Cast(Of DataRow).Select(Function(r) r(0) & " " & CStr(r(1)).Trim & " " & r(2))), "guardar otra vez conserva el acta")
    End Sub

    Public Sub Ver_parciales_los_oculta_y_los_vuelve_a_mostrar()
        Dim f As FCapturaCalificaciones = Abrir(0, "011", tipo:=9)
        Cierto(f.b_ver_parciales.Visible AndAlso f.dgv_datos.Columns("parcial1").Visible, "se ven")
        ' Each click toggles the partial columns: the first click hides them, the second shows
        ' them again.
        f.b_ver_parciales.PerformClick()
        Cierto(Not f.dgv_datos.Columns("parcial1").Visible AndAlso Not f.dgv_datos.Columns("parcial2").Visible, "ocultos")
        f.b_ver_parciales.PerformClick()
        Cierto(f.dgv_datos.Columns("parcial2").Visible, "otra vez")
    End Sub

    Public Sub Corregir_la_ponderacion_abre_el_examen_o_vuelve_a_promediar()
        ' The calculation message is raised while the form opens with this caso, so its OK is set
        ' up first.
        Responder(DialogResult.OK)
        Dim f As FCapturaCalificaciones = Abrir(0, caso:=Comunes.CASOS_MEDICINA.TOMANDO_PARCIALES)
        Cierto(Mensajes.Last.Contains("Se Termino el Proceso de Calculo"), "al abrir se promedian los parciales")
        Igual("09.0", f.dgv_datos.Rows(0).Cells("calificacion").Value)
        Cierto(f.dgv_datos.Columns("calificacion").ReadOnly AndAlso f.b_CambiarPonderacion.Visible AndAlso f.b_CambiarPonderacion.Enabled, "calculada; se puede corregir")
        ' The handler given to Hacer works on the FCorregir dialog: it ticks the ordinary-exam box
        ' and accepts, and the b_CambiarPonderacion click that opens the dialog follows.
        Hacer(Sub(d)
                  CType(d, FCorregir).chb_examen_ordinario.CheckState = CheckState.Checked
                  CType(d, FCorregir).b_aceptar.PerformClick()
              End Sub)
        f.b_CambiarPonderacion.PerformClick()
        ' Choosing the ordinary exam unlocks the grade column for typing.
        Cierto(Not f.dgv_datos.Columns("calificacion").ReadOnly, "se captura el examen ordinario")
        Clic(f.dgv_datos, 0, "calificacion")
        Teclear(f.dgv_datos, "5" & vbCr)
        Igual("05.0", f.dgv_datos.Rows(0).Cells("calificacion").Value, "el examen tecleado")
        Hacer(Sub(d)
                  ' This time the partial-average box is ticked, which puts back the averaged
                  ' grade.
                  CType(d, FCorregir).chb_promedio_parcial.CheckState = CheckState.Checked
                  CType(d, FCorregir).b_aceptar.PerformClick()
              End Sub)
        ' OK for the calculation message of the recalculation.
        Responder(DialogResult.OK)
        f.b_CambiarPonderacion.PerformClick()
        Igual("09.0", f.dgv_datos.Rows(0).Cells("calificacion").Value, "promediado otra vez")
        ' The averaged grade is locked again.
        Cierto(f.dgv_datos.Columns("calificacion").ReadOnly, "y bloqueado")
    End Sub

    Public Sub Recalcular_en_Derecho_promedia_a_quien_tiene_todos_los_parciales()
        Dim f As New FCapturaCalificaciones(Cadena, "2026-2027", "01", "6767", "D67", "5555", "captura", Comunes.TIPOSEXAMEN_MEDICINA.ORDINARIO, _
                                            "Derecho de Ejemplo", "Profesor de Ejemplo", "7-8", 1, 3, True, "001", 2018, "020", "1"c, New ArrayList, "Profesores")
        f.Show()
        Application.DoEvents()
        ' Law with the year argument passed here shows bRecalcular, and at opening row 1 (100002,
        ' with no partials) is already locked.
        Cierto(f.bRecalcular.Visible AndAlso f.dgv_datos.Rows(1).Cells("calificacion").ReadOnly, "Derecho anterior a 2019; 100002 sin parciales bloqueado")
        Responder(DialogResult.OK)
        f.bRecalcular.PerformClick()
        ' 7 + 8 + 9 = 24, divided by 3 is 8.
        Igual("08.0", f.dgv_datos.Rows(0).Cells("calificacion").Value, "promedio de 7, 8 y 9")
        Cierto(Mensajes.Last.Contains("NO tienen TODOS los PARCIALES") AndAlso f.b_guardar.Enabled, "avisa de 100002; se puede guardar")
        f = New FCapturaCalificaciones(Cadena, "2026-2027", "01", "6868", "D68", "5555", "captura", Comunes.TIPOSEXAMEN_MEDICINA.ORDINARIO, _
                                       "Derecho de Dos Parciales", "Profesor de Ejemplo", "7-8", 1, 2, True, "001", 2018, "020", "1"c, New ArrayList, "Profesores")
        f.Show()
        Application.DoEvents()
        ' In the two-partial subject only row 0 (100001) has all its partials, so only its cell is
        ' editable.
        Cierto(Not f.dgv_datos.Rows(0).Cells("calificacion").ReadOnly AndAlso f.dgv_datos.Rows(1).Cells("calificacion").ReadOnly, "materia de 2 parciales: 100001 los tiene")
    End Sub

    Public Sub Sin_parcial_sin_alumnos_o_sin_parciales_avisa()
        Responder(DialogResult.OK)
        ' Partial 4 of a three-partial subject: the form warns and closes.
        Dim f As FCapturaCalificaciones = Abrir(4)
        Cierto(Mensajes.Last.Contains("Esta materia solo tiene 3 parciales") AndAlso (f.IsDisposed OrElse Not f.Visible), "no hay parcial 4")
        Responder(DialogResult.OK)
        ' Group X00 has no students; the Boolean argument is False because this is partial
        ' capture.
        f = New FCapturaCalificaciones(Cadena, "2026-2027", "01", "1234", "X00", "5555", "captura", Comunes.TIPOSEXAMEN_MEDICINA.PARCIAL_1, _
                                       "Materia de Ejemplo", "Profesor de Ejemplo", "7-8", 1, 3, False, "001", 2020, "015", "1"c, New ArrayList, "Profesores")
        f.Show()
        Application.DoEvents()
        Cierto(Mensajes.Last.Contains("No se encontraron datos") AndAlso (f.IsDisposed OrElse Not f.Visible), "grupo sin alumnos")
        Responder(DialogResult.OK)
        ' In E67 no student has the 3 partials: the form warns but stays visible, with the grade
        ' column locked.
        f = New FCapturaCalificaciones(Cadena, "2026-2027", "01", "6767", "E67", "5555", "captura", Comunes.TIPOSEXAMEN_MEDICINA.ORDINARIO, _
                                       "Derecho de Ejemplo", "Profesor de Ejemplo", "7-8", 1, 3, True, "001", 2018, "020", "1"c, New ArrayList, "Profesores")
        f.Show()
        Application.DoEvents()
        Cierto(Mensajes.Last.Contains("Faltan alumnos con los: 3 parciales") AndAlso f.Visible AndAlso f.dgv_datos.Columns("calificacion").ReadOnly, "Derecho sin parciales: a la vista y bloqueado")
    End Sub

End Module
