''' <summary>
''' The extraordinary-exam screen as the grades system opens it: subject 9010, group E01 of
''' 2026-2027/01 (seed.sql), where 200001 and 200003 failed the ordinario.
''' </summary>
Module FCapturaCalificacionesExtTests

    Private Function Abrir(Optional ByVal facultad As String = "001", Optional ByVal grupo As String = "E01", Optional ByVal materia As String = "9010") As FCapturaCalificaciones_Ext
        Dim f As New FCapturaCalificaciones_Ext(Cadena, "2026-2027", "01", materia, grupo, "5555", "captura", _
            Comunes.TIPOSEXAMEN_MEDICINA.EXTRAORDINARIO, "FARMACOLOGIA", "PROFESOR DE EJEMPLO", "LU 7-9", 1, 2, "009", 2020, _
            facultad, New ArrayList, "Captura")
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    ''' <summary>Clicks the student's extraordinario cell, types the grade and presses Enter.</summary>
    Private Sub Capturar(ByVal f As FCapturaCalificaciones_Ext, ByVal renglon As Integer, ByVal calificacion As String)
        ' The value is committed by Enter (vbCr), not by leaving the cell. Enter also moves the
        ' editor down one row, which the later "8" then "9" capture relies on.
        Clic(f.dgv_datos, renglon, "extraordinario")
        Teclear(f.dgv_datos, calificacion & vbCr)
    End Sub

    Private Function Celda(ByVal f As FCapturaCalificaciones_Ext, ByVal renglon As Integer) As String
        ' Convert.ToString turns a Nothing or DBNull cell into "", so a rejected or never-captured
        ' grade compares equal to "".
        Return Convert.ToString(f.dgv_datos.Rows(renglon).Cells("extraordinario").Value)
    End Function

    Private Function Dato(ByVal sql As String) As Object
        ' Opens its own connection with the same connection string the form receives, so it reads
        ' what the form has written. ExecuteScalar returns the first column of the first row,
        ' which the tests convert to Int64 for COUNT(*) queries.
        Using cn As New SqlClient.SqlConnection(Cadena), cmd As New SqlClient.SqlCommand(sql, cn)
            cn.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' Each picker must be both checked and set; the save tests show that an unchecked application
    ''' picker makes saving stop with a message instead of writing.
    ''' </summary>
    Private Sub Fechas(ByVal f As FCapturaCalificaciones_Ext, ByVal aplicacion As Date, ByVal entrega As Date)
        f.dtp_fecha_aplicacion.Checked = True
        f.dtp_fecha_aplicacion.Value = aplicacion
        f.dtp_fecha_entrega.Checked = True
        f.dtp_fecha_entrega.Value = entrega
    End Sub

    Public Sub Abre_el_grupo_con_los_alumnos_que_reprobaron_el_ordinario()
        Dim f = Abrir()
        ' E01 lists only the two students entitled to the extraordinario, in order: row 0 is
        ' 200001 and row 1 is 200003, which the other tests address by index.
        Igual(2, f.dgv_datos.Rows.Count, "alumnos con derecho")
        Igual("200001", Convert.ToString(f.dgv_datos.Rows(0).Cells("clave_unica").Value))
        Igual("200003", Convert.ToString(f.dgv_datos.Rows(1).Cells("clave_unica").Value))
        Igual("IBARRA SOLIS JUAN", Convert.ToString(f.dgv_datos.Rows(1).Cells("nombre_alumno").Value))
        ' Both column checks are joined with AndAlso, so this one assertion fails if the grade
        ' column is locked or if the name column is editable.
        Cierto(Not f.dgv_datos.Columns("extraordinario").ReadOnly AndAlso f.dgv_datos.Columns("nombre_alumno").ReadOnly, "solo el extraordinario se captura")
        Cierto(Not f.dgv_datos.Columns("cve_carrera").Visible, "carrera oculta")
        Igual("FARMACOLOGIA", f.lab_materia.Text)
        ' Outside faculty 009 and with nothing captured, saving starts disabled; the weighting
        ' test, under 009, enables it by calculating.
        Cierto(Not f.b_guardar.Enabled, "fuera de la facultad 009 no guarda sin captura")
        Cierto(f.pb_logotipo.BackgroundImage IsNot Nothing, "logotipo de la facultad")
    End Sub

    Public Sub Captura_valida_la_calificacion_y_limpia_la_erronea()
        Dim f = Abrir()
        ' Row 1 is 200003; 12 is above the 0 to 10 range, so the cell is cleared.
        Capturar(f, 1, "12")
        Igual("", Celda(f, 1), "mayor que 10")
        ' No new click: after a rejection the editor stays on row 1, so a second out-of-range
        ' grade lands in the same cell.
        Teclear(f.dgv_datos, "15" & vbCr)
        Igual("", Celda(f, 1), "otra mayor que 10 en la misma celda")
        ' The count is taken after the out-of-range entries, so the check further down counts only
        ' the two letter warnings.
        Dim avisos As Integer = Mensajes.Count
        ' Each letter warning needs its own OK, set up before the keys that raise it.
        Responder(DialogResult.OK)
        Teclear(f.dgv_datos, "abc" & vbCr)
        Igual("", Celda(f, 1), "letras")
        Cierto(Mensajes.Last().Contains("Solamente se Permiten Números"), "avisa")
        Responder(DialogResult.OK)
        Teclear(f.dgv_datos, "xyz" & vbCr)
        Igual("", Celda(f, 1), "otras letras")
        Igual(avisos + 2, Mensajes.Count, "avisa cada vez")
        Fechas(f, #1/10/2027#, #1/12/2027#)
        ' Yes and then OK are set up before the click, one answer for each dialog the save raises.
        Responder(DialogResult.Yes)
        Responder(DialogResult.OK)
        f.b_guardar.PerformClick()
        Cierto(Mensajes.Last().Contains("Se guardaron las calificaciones"), "guarda")
        ' After only rejected entries, no row with exam type key 10 exists for 200003.
        Igual(0L, Convert.ToInt64(Dato("SELECT COUNT(*) FROM alumnos_parciales WHERE clave_unica = 200003 AND clave_tipo_examen = 10")), "nada rechazado se guarda")
        Capturar(f, 0, "8")
        ' Enter on row 0 moved the editor to row 1, so this "9" needs no click and both grades are
        ' kept.
        Teclear(f.dgv_datos, "9" & vbCr)
        Igual("8 9", Celda(f, 0) & " " & Celda(f, 1), "calificación válida, y Enter pasa al siguiente alumno")
        Cierto(f.b_guardar.Enabled, "habilita guardar")
    End Sub

    Public Sub En_ingles_solo_se_acepta_AC_o_NA()
        ' Group E04 of subject 4321 takes the letter grades: lowercase "ac" and a digit are both
        ' cleared, and only uppercase "AC" stays.
        Dim f = Abrir(grupo:="E04", materia:="4321")
        Capturar(f, 0, "ac")
        Igual("", Celda(f, 0), "en minúsculas")
        Teclear(f.dgv_datos, "9" & vbCr)
        Igual("", Celda(f, 0), "un número")
        Teclear(f.dgv_datos, "AC" & vbCr)
        Igual("AC", Celda(f, 0))
    End Sub

    Public Sub Guarda_cada_calificacion_capturada()
        Dim f = Abrir()
        Fechas(f, #1/10/2027#, #1/12/2027#)
        Capturar(f, 1, "7")
        Responder(DialogResult.Yes)
        Responder(DialogResult.OK)
        f.b_guardar.PerformClick()
        ' The saved row is found by subject, group, exam type key 10 and partial number 10, and it
        ' is stored with publicada = 0.
        Igual("7", Dato("SELECT calificacion FROM alumnos_parciales WHERE clave_unica = 200003 AND clave_materia = 9010 AND clave_grupo = 'E01' AND clave_tipo_examen = 10 AND numero_parcial = 10 AND publicada = 0"), "guardada")
        Igual("2027-01-10", Convert.ToDateTime(Dato("SELECT fecha_aplicacion_examen FROM alumnos_parciales WHERE clave_unica = 200003 AND clave_tipo_examen = 10")).ToString("yyyy-MM-dd"))
        ' 200001 got no grade, so no row is written for it.
        Igual(0L, Convert.ToInt64(Dato("SELECT COUNT(*) FROM alumnos_parciales WHERE clave_unica = 200001 AND clave_tipo_examen = 10")), "sin calificación no se guarda")
        Cierto(Mensajes.Last().Contains("Se guardaron las calificaciones"), "avisa")
        ' Saved again (another day, so that it is not taken for another exam), the grade is
        ' reported as already there.
        Fechas(f, #1/11/2027#, #1/12/2027#)
        Responder(DialogResult.Yes)
        Responder(DialogResult.OK)
        f.b_guardar.PerformClick()
        ' The duplicate is reported in tb_errores with the student's key rather than in a message
        ' box.
        Cierto(f.tb_errores.Text.Contains("200003") AndAlso f.tb_errores.Text.Contains("ya estaba guardada"), "duplicada")
    End Sub

    Public Sub Guardar_pide_las_fechas_y_su_orden()
        Dim f = Abrir()
        Capturar(f, 0, "9")
        ' One OK for the missing application date message; nothing is saved on this click.
        Responder(DialogResult.OK)
        f.b_guardar.PerformClick()
        Cierto(Mensajes.Last().Contains("FECHA DE APLICACIÓN DEL EXAMEN"), "falta la fecha de aplicación")
        ' The delivery date is now earlier than the application date.
        Fechas(f, #1/12/2027#, #1/10/2027#)
        Responder(DialogResult.OK)
        f.b_guardar.PerformClick()
        ' Instead of saving, the form unchecks the delivery picker, and the count below confirms
        ' nothing was written for 200001.
        Cierto(Not f.dtp_fecha_entrega.Checked, "entrega antes de aplicación: se quita la entrega")
        Igual(0L, Convert.ToInt64(Dato("SELECT COUNT(*) FROM alumnos_parciales WHERE clave_unica = 200001 AND clave_tipo_examen = 10")), "nada guardado")
    End Sub

    Public Sub Pondera_el_extraordinario_de_medicina_con_el_grupo_anterior()
        ' "009" fills the first optional parameter, facultad, so group and subject keep E01 and
        ' 9010.
        Dim f = Abrir("009")
        Responder(DialogResult.Yes)
        Responder(DialogResult.OK)
        ' Calculating the weighting also brings in a third student, one with an extraordinary
        ' partial.
        f.b_calcular.PerformClick()
        Igual(3, f.dgv_datos.Rows.Count, "también quien tiene parcial extraordinario")
        ' 6 weighted 60 plus 4 weighted 40 is 360 + 160 = 520; divided by 100 this gives 5.2,
        ' shown with one decimal and no leading zero.
        Igual("5.2", Celda(f, 0), "(6 x 60 + 4 x 40) / 100")
        ' Row 2 has no previous group, so there is nothing to weight and its cell stays empty.
        Igual("", Celda(f, 2), "sin grupo anterior")
        Cierto(f.b_guardar.Enabled, "habilita guardar la ponderación")
        Cierto(Mensajes.Last().Contains("Se terminó la ponderación"), "avisa")
    End Sub

    Public Sub Sale_tras_confirmar()
        Dim f = Abrir()
        Responder(DialogResult.No)
        f.b_salir.PerformClick()
        Cierto(f.Visible, "No: sigue abierta")
        Responder(DialogResult.Yes)
        f.b_salir.PerformClick()
        ' IsDisposed OrElse Not Visible accepts a form that was either closed or hidden.
        Cierto(f.IsDisposed OrElse Not f.Visible, "Sí: se cierra")
        Cierto(Mensajes.Last().Contains("Desea SALIR"), "pregunta")

        f = Abrir()
        Capturar(f, 0, "8")
        ' One Yes is enough here: with an unsaved grade, the question asked is the reminder to
        ' save, and answering it exits.
        Responder(DialogResult.Yes)
        f.b_salir.PerformClick()
        Cierto(Mensajes.Last().Contains("GUARDAR los cambios"), "con cambios sin guardar recuerda guardarlos")
        Cierto(f.IsDisposed OrElse Not f.Visible, "y sale")
    End Sub

    Public Sub Quien_debe_pagos_no_se_captura()
        Dim f = Abrir(grupo:="E03")
        ' Row 0 of E03 owes payments and row 1 has an extension; each state colours its grade cell
        ' differently.
        Igual(Color.OrangeRed, f.dgv_datos.Rows(0).Cells("extraordinario").Style.BackColor, "adeudo")
        Igual(Color.Yellow, f.dgv_datos.Rows(1).Cells("extraordinario").Style.BackColor, "prórroga")
        Responder(DialogResult.OK)
        Clic(f.dgv_datos, 0, "extraordinario")
        ' No Enter is typed: a single key on the debtor's cell raises the regulation warning and
        ' locks the cell.
        Teclear(f.dgv_datos, "7")
        Cierto(Mensajes.Last().Contains("Artículo 14"), "avisa el reglamento")
        Cierto(f.dgv_datos.Rows(0).Cells("extraordinario").ReadOnly, "bloquea la celda")
        Responder(DialogResult.OK)
        ' The click on row 1 sends "abc" to that student, where it is rejected as letters.
        Capturar(f, 1, "abc")
        Cierto(Mensajes.Last().Contains("Solamente se Permiten Números"), "el siguiente alumno toma lo tecleado")
        Teclear(f.dgv_datos, "6" & vbCr)
        ' The "7" typed on row 0 was not kept.
        Igual("", Celda(f, 0), "lo tecleado no queda")
        Igual("6", Celda(f, 1), "con prórroga sí se captura")
        Fechas(f, #1/10/2027#, #1/12/2027#)
        Responder(DialogResult.Yes)
        Responder(DialogResult.OK)
        f.b_guardar.PerformClick()
        Igual(0L, Convert.ToInt64(Dato("SELECT COUNT(*) FROM alumnos_parciales WHERE clave_unica = 200004 AND clave_grupo = 'E03'")), "sin calificación para quien debe")
        Igual("6", Dato("SELECT calificacion FROM alumnos_parciales WHERE clave_unica = 200005 AND clave_grupo = 'E03'"), "la de la prórroga se guarda")
    End Sub

    Public Sub Sin_alumnos_con_derecho_avisa_y_cierra()
        ' The OK is set up before opening because the no-students message is raised while the form
        ' opens.
        Responder(DialogResult.OK)
        Dim f = Abrir(grupo:="E02")
        ' A second pump lets the message and the close that follow Show finish before the checks
        ' run.
        Application.DoEvents()
        Cierto(Mensajes.Last().Contains("No hay Alumnos que tengan derecho"), "avisa")
        Cierto(f.IsDisposed OrElse Not f.Visible, "se cierra")
    End Sub

End Module
