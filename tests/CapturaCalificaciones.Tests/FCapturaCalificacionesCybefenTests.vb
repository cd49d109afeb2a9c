''' <summary>FCapturaCalificaciones_Cybefen, started as its twin Brasatro is, on groups M81, M82 and M84, and M92 and M93 (corrections) of subject 1234.</summary>
Module FCapturaCalificacionesCybefenTests

    Private Function Abrir(ByVal grupo As String, ByVal examen As TIPOSEXAMEN_MEDICINA, ByVal ordinario As Boolean) As FCapturaCalificaciones_Cybefen
        ' Passes 25 classes instead of the default 28, so reading 25 back proves the value came
        ' from the dialog.
        Return CType(AbrirMedicina(GetType(FCapturaCalificaciones_Cybefen), grupo, examen, ordinario, "25"), FCapturaCalificaciones_Cybefen)
    End Function

    Public Sub Abrir_grupo_arranca_como_su_gemelo()
        Dim f = Abrir("M81", TIPOSEXAMEN_MEDICINA.PARCIAL_3, False)
        Igual(3, f.dgv_datos.Rows.Count, "alumnos")
        Igual("7", CStr(f.dgv_datos.Rows(1).Cells("parcial2").Value), "parcial 2 publicado")
        Igual("25", f.tb_no_clases.Text, "clases impartidas")
        Cierto(Not f.dgv_datos.Columns(COLUMNAS.FP3).ReadOnly, "se captura el parcial 3")
        ' When the screen is opened for a partial rather than the ordinary, the correction button
        ' stays hidden.
        Cierto(Not f.b_corregir.Visible, "sin ordinario no hay corrección")
    End Sub

    Public Sub Parcial_2_abre_su_columna_y_guarda_como_parcial_2()
        Dim f = Abrir("M84", TIPOSEXAMEN_MEDICINA.PARCIAL_2, False)
        Cierto(Not f.dgv_datos.Columns(COLUMNAS.FP2).ReadOnly AndAlso f.b_parc_ordinario.Text = "PARCIAL 2", "se captura el parcial 2")
        Capturar(f.dgv_datos, COLUMNAS.FP2, 0, "6")
        Responder(DialogResult.Yes)
        f.b_parc_ordinario.PerformClick()
        ' Only the first student got a grade, and only that row is saved, so no ORDER BY is
        ' needed.
        Igual("100081,6", Consulta("SELECT clave_unica, calificacion FROM alumnos_parciales WHERE clave_grupo = 'M84' AND numero_parcial = 2 AND clave_tipo_examen = 8"))
        Ejecuta("DELETE FROM alumnos_parciales WHERE clave_grupo = 'M84'")
    End Sub

    Public Sub Capturar_y_guardar_parcial()
        Dim f = Abrir("M81", TIPOSEXAMEN_MEDICINA.PARCIAL_3, False)
        ' 9.5 is stored as typed. The third row gets no value, and no row is saved for it.
        Capturar(f.dgv_datos, COLUMNAS.FP3, 0, "9.5")
        Capturar(f.dgv_datos, COLUMNAS.FP3, 1, "abc")
        Igual("", CStr(f.dgv_datos.Rows(1).Cells(COLUMNAS.FP3).Value), "valor inválido se borra")
        Capturar(f.dgv_datos, COLUMNAS.FP3, 1, "NP")
        Responder(DialogResult.Yes)
        f.b_parc_ordinario.PerformClick()
        Igual("100081,9.5;100082,NP", Consulta("SELECT clave_unica, calificacion FROM alumnos_parciales WHERE clave_grupo = 'M81' AND numero_parcial = 3 ORDER BY clave_unica"))
        Ejecuta("DELETE FROM alumnos_parciales WHERE clave_grupo = 'M81' AND numero_parcial = 3")
    End Sub

    Public Sub Guardar_etapa_del_ordinario()
        Dim f = Abrir("M82", TIPOSEXAMEN_MEDICINA.ORDINARIO, True)
        Dim col As Integer = f.dgv_datos.Columns("parcial_ordinario").Index
        Capturar(f.dgv_datos, col, 0, "10.0")
        ' The same button is pressed twice: with No nothing is written, and with Yes the stage is
        ' saved.
        Responder(DialogResult.No)
        f.b_parc_ordinario.PerformClick()
        Igual("", Consulta("SELECT calificacion FROM alumnos_parciales WHERE clave_grupo = 'M82' AND clave_tipo_examen = 10"), "No no guarda")
        Responder(DialogResult.Yes)
        f.b_parc_ordinario.PerformClick()
        Igual("100081,10.0", Consulta("SELECT clave_unica, calificacion FROM alumnos_parciales WHERE clave_grupo = 'M82' AND clave_tipo_examen = 10"))
        Ejecuta("DELETE FROM alumnos_parciales WHERE clave_grupo = 'M82' AND clave_tipo_examen = 10")
    End Sub

    Public Sub Salir_y_guardia_de_cierre()
        Dim f = Abrir("M81", TIPOSEXAMEN_MEDICINA.PARCIAL_3, False)
        f.Close()
        Cierto(f.Visible, "el primer cierre se detiene")
        Responder(DialogResult.No)
        ' Here the No answers the Salir button rather than a Close, so both ways out are covered.
        f.b_salir.PerformClick()
        Cierto(f.Visible, "No se queda")
        Responder(DialogResult.Yes)
        f.b_salir.PerformClick()
        Cierto(Not f.Visible, "Salir cierra")
    End Sub

    Public Sub Corregir_examen_ordinario_repondera_el_kardex_y_borra_el_extraordinario()
        Dim f = Abrir("M92", TIPOSEXAMEN_MEDICINA.ORDINARIO, True)
        Cierto(f.b_corregir.Visible, "con ordinario se puede corregir")
        ' b_corregir opens FCorregir. The queued step picks the ordinary exam there, which reopens
        ' that column for capture.
        Hacer(Sub(d)
                  Dim dlg = CType(d, FCorregir)
                  dlg.chb_examen_ordinario.CheckState = CheckState.Checked
                  dlg.b_aceptar.PerformClick()
              End Sub)
        f.b_corregir.PerformClick()
        Dim col As Integer = f.dgv_datos.Columns("parcial_ordinario").Index
        ' The correction hides its own button and empties the second student's ordinario cell
        ' before the new exam grade is typed.
        Cierto(Not f.b_corregir.Visible AndAlso Not f.dgv_datos.Rows(1).Cells(col).ReadOnly, "reabre el examen ordinario")
        Igual("", CStr(f.dgv_datos.Rows(1).Cells("ordinario").Value), "el ordinario se vacía")
        Capturar(f.dgv_datos, col, 1, "08.0")
        Responder(DialogResult.Yes)
        f.b_parc_ordinario.PerformClick()
        ' Every kardex row for the group is reweighted and keeps numero_acta 000901, not only the
        ' corrected student's row.
        Igual("100081,09.0,000901;100082,07.0,000901;100083,07.5,000901", Consulta("SELECT clave_unica, calificacion, numero_acta FROM kardex WHERE clave_grupo = 'M92' AND clave_tipo_examen = 1 ORDER BY clave_unica"), "ordinario ponderado, con su acta")
        ' The extraordinary rows (clave_tipo_examen 2) are removed from the kardex, and the grid
        ' column is reloaded empty.
        Igual("", Consulta("SELECT calificacion FROM kardex WHERE clave_grupo = 'M92' AND clave_tipo_examen = 2"), "ya no necesita extraordinario")
        Igual("", CStr(f.dgv_datos.Rows(1).Cells("extraordinario").Value), "la columna se recarga")
        ' The new exam grade is also stored as the stage row, with clave_tipo_examen 10.
        Igual("08.0", Consulta("SELECT calificacion FROM alumnos_parciales WHERE clave_grupo = 'M92' AND clave_tipo_examen = 10 AND clave_unica = 100082"))
    End Sub

    Public Sub Corregir_promedio_parcial_lo_recalcula_guarda_y_repondera_el_kardex()
        Dim f = Abrir("M93", TIPOSEXAMEN_MEDICINA.ORDINARIO, True)
        Hacer(Sub(d)
                  Dim dlg = CType(d, FCorregir)
                  dlg.chb_promedio_parcial.CheckState = CheckState.Checked
                  dlg.b_aceptar.PerformClick()
              End Sub)
        f.b_corregir.PerformClick()
        Dim col As Integer = f.dgv_datos.Columns("promedio_parcial").Index
        ' Recalculated when the correction opens: (7 + 6 + 8) / 3 = 7, shown as 07.0.
        Igual("07.0", CStr(f.dgv_datos.Rows(1).Cells(col).Value), "recalculado de los parciales 7, 6 y 8")
        Capturar(f.dgv_datos, col, 0, "8")
        Responder(DialogResult.Yes)
        f.b_prom_parcial.PerformClick()
        ' The typed 8 is saved as typed, while the recalculated averages are saved formatted, all
        ' with clave_tipo_examen 9. The kardex is then reweighted from them.
        Igual("100081,8;100082,07.0;100083,08.0", Consulta("SELECT clave_unica, calificacion FROM alumnos_parciales WHERE clave_grupo = 'M93' AND clave_tipo_examen = 9 ORDER BY clave_unica"))
        Igual("100081,08.5,000951;100082,06.0,000951;100083,07.5,000951", Consulta("SELECT clave_unica, calificacion, numero_acta FROM kardex WHERE clave_grupo = 'M93' AND clave_tipo_examen = 1 ORDER BY clave_unica"), "ordinario reponderado")
        f.Dispose()
        ' After saving, a fresh screen on the same group offers the correction again.
        Cierto(Abrir("M93", TIPOSEXAMEN_MEDICINA.ORDINARIO, True).b_corregir.Visible, "el grupo se vuelve a abrir")
    End Sub

    Public Sub Captura_Ponderacion_guarda_solo_si_suma_cien()
        ' Built directly rather than through AbrirMedicina and shown modally, so the whole
        ' exchange is queued beforehand.
        Dim f As New Captura_Ponderacion(Cadena, "2026-2027", "01", "1234", "M92", "5555", "captura", 1, "Materia", "Profesor", "7-9", 1, 2, True, "001", 2020, "015", "A"c, False)
        Hacer(Sub(d)
                  f.tb_pond1.Text = "40"
                  f.tb_pond2.Text = "50"
                  ' 40 plus 50 makes 90, so the save warns about less than 100% and the OK answer
                  ' keeps the form open. The nested step then raises the second weight to 60 and
                  ' saves at 100.
                  Responder(DialogResult.OK, f)
                  Hacer(Sub(g)
                            f.tb_pond2.Text = "60"
                            f.b_guardar.PerformClick()
                        End Sub)
                  f.b_guardar.PerformClick()
              End Sub)
        f.ShowDialog()
        f.Dispose()
        Cierto(Mensajes.Any(Function(m) m.Contains("menos de 100%")), "90% no se guarda")
        ' Only the pair that sums to 100 is stored, one row per partial with es_fraccion 0.
        Igual("1,40,0;2,60,0", Consulta("SELECT numero_parcial, ponderacion, es_fraccion FROM ponderaciones WHERE clave_grupo = 'M92' ORDER BY numero_parcial"))
    End Sub

End Module
