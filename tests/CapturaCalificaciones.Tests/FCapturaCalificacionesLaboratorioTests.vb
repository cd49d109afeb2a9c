''' <summary>The laboratory capture screen's jobs on group C67 of subject 1234 (3 partials).</summary>
Module FCapturaCalificacionesLaboratorioTests

    ''' <summary>Opens the screen for partial n (0 = ordinary capture) as the grades system does, and shows it.</summary>
    Private Function Abrir(ByVal parcial As Short, Optional ByVal facultad As String = "015", Optional ByVal tipo As Short = 1, Optional ByVal caso As Short = 0) As FCapturaCalificaciones_Laboratorio
        ' Partial 0 means ordinary capture: the exam type then comes from tipo, and the Boolean
        ' argument is True. Any other partial number is itself cast to the exam-type enum, so 2
        ' becomes the member whose value is 2. Show and DoEvents let the grid fill before the
        ' caller inspects it.
        Dim f As New FCapturaCalificaciones_Laboratorio(Cadena, "2026-2027", "01", "1234", "C67", "5555", "captura", CType(IIf(parcial = 0, tipo, parcial), Comunes.TIPOSEXAMEN_MEDICINA), _
                                            "Laboratorio de Ejemplo", "Profesor de Ejemplo", "7-8", 1, 3, parcial = 0, "001", 2020, facultad, "1"c, New ArrayList, "Profesores", 0, caso)
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    ''' <summary>
    ''' Also used for UPDATE and DELETE: Fill runs the statement and the returned table simply has
    ''' no rows.
    ''' </summary>
    Private Function Consulta(ByVal sql As String) As DataTable
        Dim DT As New DataTable
        Using Ad As New SqlDataAdapter(sql, Cadena)
            Ad.Fill(DT)
        End Using
        Return DT
    End Function

    Public Sub Abre_el_grupo_con_la_columna_de_captura()
        Dim f As FCapturaCalificaciones_Laboratorio = Abrir(2)
        Igual(5, f.dgv_datos.Rows.Count, "alumnos")
        ' The form places the current cell on the requested partial's column, so typing can start
        ' without a click.
        Igual("parcial2", f.dgv_datos.CurrentCell.OwningColumn.Name, "columna 3: el parcial 2")
        Igual("9", CStr(f.dgv_datos.Rows(0).Cells("parcial2").Value).Trim, "parcial 2 publicado")
        ' Opacity 1.0 checks that the form ends fully visible, together with the logo.
        Cierto(f.pb_logotipo.BackgroundImage IsNot Nothing AndAlso f.Opacity = 1.0, "con logotipo y visible")
    End Sub

    Public Sub Parcial_tecleado_se_formatea_y_se_guarda()
        Dim f As FCapturaCalificaciones_Laboratorio = Abrir(2)
        ' Finally deletes the saved row, so other tests still see C67's partial 2 without a grade
        ' for 100004.
        Try
            Clic(f.dgv_datos, 3, "parcial2")
            Teclear(f.dgv_datos, "8.5")
            ' Checked before Enter, while the editing control is still active.
            Igual(Color.Blue, f.dgv_datos.EditingControl.ForeColor, "el editor de calificaciones")
            Teclear(f.dgv_datos, vbCr)
            ' 8.5 is stored as "08.5": two integer digits and one decimal.
            Igual("08.5", f.dgv_datos.Rows(3).Cells("parcial2").Value, "formateada")
            f.dtp_fecha_aplicacion.Checked = True : f.dtp_fecha_aplicacion.Value = #11/2/2026#
            f.dtp_fecha_entrega.Checked = True : f.dtp_fecha_entrega.Value = #11/5/2026#
            f.b_guardar.PerformClick()
            ' Row 3 of the grid is 100004, the student queried here.
            Igual("08.5", CStr(Consulta("SELECT calificacion FROM alumnos_parciales WHERE clave_grupo = 'C67' AND numero_parcial = 2 AND clave_unica = 100004").Rows(0)(0)).Trim, "guardada")
        Finally
            Consulta("DELETE FROM alumnos_parciales WHERE clave_grupo = 'C67' AND numero_parcial = 2 AND clave_unica = 100004")
        End Try
    End Sub

    Public Sub Captura_valida_al_confirmar_y_formatea_el_ordinario()
        Dim f As FCapturaCalificaciones_Laboratorio = Abrir(0)
        Clic(f.dgv_datos, 1, "calificacion")
        ' One string for two students: each Enter commits a grade and moves down, so 8 lands on
        ' row 1 and 7.5 on row 2.
        Teclear(f.dgv_datos, "8" & vbCr & "7.5" & vbCr)
        Igual("08.0 07.5", f.dgv_datos.Rows(1).Cells("calificacion").Value & " " & f.dgv_datos.Rows(2).Cells("calificacion").Value, "formateadas, en dos alumnos seguidos")
        Cierto(f.b_guardar.Enabled, "hay cambios que guardar")
        Teclear(f.dgv_datos, "12" & vbCr)
        ' 12 is above 10, so the cell is cleared.
        Igual("", f.dgv_datos.Rows(3).Cells("calificacion").Value, "mayor que 10: se borra")
        ' After a rejection the current row stays at 3 instead of moving down.
        Igual(3, f.dgv_datos.CurrentCell.RowIndex, "y el renglón se queda")
    End Sub

    Public Sub Calcular_y_guardar_el_promedio()
        Dim f As FCapturaCalificaciones_Laboratorio = Abrir(0, caso:=4)
        Responder(DialogResult.Yes)
        Responder(DialogResult.OK)
        f.b_calcular.PerformClick()
        ' 6 + 7 + 5 = 18, divided by 3 is 6, stored as "06.0".
        Igual("06.0", f.dgv_datos.Rows(1).Cells("calificacion").Value, "promedio de 6, 7 y 5")
        ' 100004 lacks a partial, so it is listed in the warning and not averaged.
        Cierto(Mensajes.Last.Contains("NO tienen TODOS los PARCIALES"), "avisa de 100004")
        f.dtp_fecha_aplicacion.Checked = True : f.dtp_fecha_aplicacion.Value = #12/10/2026#
        f.dtp_fecha_entrega.Checked = True : f.dtp_fecha_entrega.Value = #12/14/2026#
        Cierto(f.b_guardar.Enabled, "las fechas permiten guardar")
        f.b_guardar.PerformClick()
        ' The ordinary grade is written to kardex with exam type key 1.
        Igual("06.0", CStr(Consulta("SELECT calificacion FROM kardex WHERE clave_grupo = 'C67' AND clave_unica = 100002 AND clave_tipo_examen = 1").Rows(0)(0)).Trim, "en el kardex")
        Cierto(f.dgv_datos.Rows(1).Cells("calificacion").ReadOnly, "lo guardado se bloquea")
    End Sub

    Public Sub Salir_pregunta_y_cierra()
        Dim f As FCapturaCalificaciones_Laboratorio = Abrir(2)
        Responder(DialogResult.No)
        f.b_salir.PerformClick()
        Cierto(f.Visible, "se queda")
        Clic(f.dgv_datos, 0, "parcial2")
        ' A committed grade leaves unsaved changes, so the next exit asks about saving first.
        Teclear(f.dgv_datos, "5" & vbCr)
        Responder(DialogResult.Yes)
        f.b_salir.PerformClick()
        Cierto(Mensajes.Last.Contains("GUARDAR los cambios"), "con cambios sin guardar lo recuerda a la primera")
        Cierto(f.IsDisposed OrElse Not f.Visible, "sale")
    End Sub

    Public Sub Ver_parciales_del_alumno()
        Dim f As FCapturaCalificaciones_Laboratorio = Abrir(0, tipo:=9)
        Responder(DialogResult.OK)
        f.b_ver_parciales.PerformClick()
        Cierto(Mensajes.Last.Contains("Parcial 1: 8") AndAlso Mensajes.Last.Contains("Parcial 3: 10"), "los de 100001")
    End Sub

    Public Sub Clic_en_un_alumno_moroso_dice_por_que()
        ' Payment checks are turned on for period 01 before opening, and Finally turns them off so
        ' the other tests open without debtor colouring.
        Consulta("UPDATE ciclo_escolar SET pagos_captura_parciales = 1 WHERE periodo = '01'")
        Try
            Dim f As FCapturaCalificaciones_Laboratorio = Abrir(2)
            ' Cells(3) is the partial-2 cell by index; row 4 is 100067.
            Igual(Color.OrangeRed, f.dgv_datos.Rows(4).Cells(3).Style.BackColor, "100067 no ha pagado")
            Responder(DialogResult.OK)
            Clic(f.dgv_datos, 3, "parcial2")
            ' Accepts the word with or without its accent.
            Cierto(Mensajes.Last.Contains("Prórroga de Pago") OrElse Mensajes.Last.Contains("Prorroga de Pago"), "100004 tiene prórroga")
        Finally
            Consulta("UPDATE ciclo_escolar SET pagos_captura_parciales = 0 WHERE periodo = '01'")
        End Try
    End Sub

    Public Sub Recalcular_en_Derecho()
        ' Law faculty "020", subject 6767, group D67, ordinary, with the caso argument given
        ' explicitly as 0.
        Dim f As New FCapturaCalificaciones_Laboratorio(Cadena, "2026-2027", "01", "6767", "D67", "5555", "captura", Comunes.TIPOSEXAMEN_MEDICINA.ORDINARIO, _
                                            "Derecho de Ejemplo", "Profesor de Ejemplo", "7-8", 1, 3, True, "001", 2018, "020", "1"c, New ArrayList, "Profesores", 0)
        f.Show()
        Application.DoEvents()
        Responder(DialogResult.OK)
        f.bRecalcular.PerformClick()
        ' 7 + 8 + 9 = 24, divided by 3 is 8, stored as "08.0".
        Igual("08.0", f.dgv_datos.Rows(0).Cells("calificacion").Value, "promedio de 7, 8 y 9")
        Cierto(f.b_guardar.Enabled, "se puede guardar")
        f = New FCapturaCalificaciones_Laboratorio(Cadena, "2026-2027", "01", "6868", "D68", "5555", "captura", Comunes.TIPOSEXAMEN_MEDICINA.ORDINARIO, _
                                            "Derecho de Dos Parciales", "Profesor de Ejemplo", "7-8", 1, 2, True, "001", 2018, "020", "1"c, New ArrayList, "Profesores", 0)
        f.Show()
        Application.DoEvents()
        ' In the two-partial subject only row 0 (100001) has all its partials, so only its cell is
        ' editable.
        Cierto(Not f.dgv_datos.Rows(0).Cells("calificacion").ReadOnly AndAlso f.dgv_datos.Rows(1).Cells("calificacion").ReadOnly, "materia de 2 parciales: 100001 los tiene")
        ' OK set up for the missing-partials message that E67 raises while opening.
        Responder(DialogResult.OK)
        f = New FCapturaCalificaciones_Laboratorio(Cadena, "2026-2027", "01", "6767", "E67", "5555", "captura", Comunes.TIPOSEXAMEN_MEDICINA.ORDINARIO, _
                                            "Derecho de Ejemplo", "Profesor de Ejemplo", "7-8", 1, 3, True, "001", 2018, "020", "1"c, New ArrayList, "Profesores", 0)
        f.Show()
        Application.DoEvents()
        ' With no student holding the 3 partials, the form stays open but the whole grade column
        ' is locked.
        Cierto(Mensajes.Last.Contains("Faltan alumnos con los: 3 parciales") AndAlso f.Visible AndAlso f.dgv_datos.Columns("calificacion").ReadOnly, "nadie tiene los parciales: bloqueado")
    End Sub

End Module
