''' <summary>The capture screen's jobs on group C67 of subject 1234 (3 partials), as the grades system opens it.</summary>
Module FCapturaCalificacionesTests

    ''' <summary>Opens the screen for partial n (0 = ordinary capture) and shows it.</summary>
    Private Function Abrir(ByVal parcial As Short, Optional ByVal facultad As String = "015", Optional ByVal tipo As Short = 1, Optional ByVal caso As Short = 0) As FCapturaCalificaciones
        Dim f As New FCapturaCalificaciones(Cadena, "2026-2027", "01", "1234", "C67", "5555", "captura", CType(IIf(parcial = 0, tipo, parcial), Comunes.TIPOSEXAMEN_MEDICINA), _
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

    Private Sub Capturar(ByVal dgv As DataGridView, ByVal ren As Integer, ByVal columna As String, ByVal valor As String)
        dgv.CurrentCell = dgv.Rows(ren).Cells(columna)
        dgv.BeginEdit(True)
        dgv.EditingControl.Text = valor
        dgv.EndEdit()
    End Sub

    Public Sub Abre_el_grupo_en_el_parcial_pedido()
        Dim f As FCapturaCalificaciones = Abrir(2)
        Igual(5, f.dgv_datos.Rows.Count, "alumnos")
        Igual("parcial2", f.dgv_datos.CurrentCell.OwningColumn.Name, "se captura el parcial 2")
        Igual("8", CStr(f.dgv_datos.Rows(0).Cells("parcial1").Value).Trim, "parcial 1 guardado")
        Cierto(f.dgv_datos.Columns("parcial1").ReadOnly AndAlso Not f.dgv_datos.Columns("parcial2").ReadOnly, "solo el parcial 2 se edita")
        Cierto(Not f.dgv_datos.Columns("calificacion").Visible, "sin columna de ordinario")
        Igual(1.0, f.Opacity, "visible")
    End Sub

    Private Sub Tecla(ByVal f As Form, ByVal tecla As Keys)
        GetType(Form).GetMethod("ProcessCmdKey", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, New Object() {New Message(), tecla})
        Application.DoEvents()
    End Sub

    ''' <summary>A click on a control that the screen keeps hidden (PerformClick needs it visible).</summary>
    Private Sub Clic(ByVal boton As Button)
        GetType(Button).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(boton, New Object() {EventArgs.Empty})
    End Sub

    Public Sub Captura_formatea_la_calificacion_o_la_borra_y_pasa_a_las_faltas()
        Dim f As FCapturaCalificaciones = Abrir(2)
        Capturar(f.dgv_datos, 0, "parcial2", "8.5")
        Igual("08.5", f.dgv_datos.Rows(0).Cells("parcial2").Value, "formateada")
        Cierto(f.b_guardar.Enabled AndAlso f.b_cancelar.Enabled, "hay cambios que guardar")
        Capturar(f.dgv_datos, 1, "parcial2", "12")
        Igual("", f.dgv_datos.Rows(1).Cells("parcial2").Value, "rechazada")
        f.dgv_datos.CurrentCell = f.dgv_datos.Rows(0).Cells("parcial2")
        For i As Integer = 1 To 4
            Tecla(f, Keys.Down)
        Next
        f.dgv_datos.CurrentCell = f.dgv_datos.Rows(4).Cells("parcial2")
        f.dgv_datos.BeginEdit(True)
        f.dgv_datos.EditingControl.Text = "9"
        Tecla(f, Keys.Down)
        Igual("09.0", f.dgv_datos.Rows(4).Cells("parcial2").Value, "confirmada con la flecha")
        Igual("faltas2", f.dgv_datos.CurrentCell.OwningColumn.Name, "tras el último alumno, las faltas")
        f.dgv_datos.BeginEdit(True)
        f.dgv_datos.EditingControl.Text = "x"
        Responder(DialogResult.OK)
        Tecla(f, Keys.Enter)
        Cierto(Mensajes.Last.Contains("Solamente se Permiten Números"), "faltas no numéricas")
        Igual("", f.dgv_datos.Rows(0).Cells("faltas2").Value)
    End Sub

    Public Sub Guardar_pide_las_fechas_y_escribe_el_parcial()
        Dim f As FCapturaCalificaciones = Abrir(2)
        Capturar(f.dgv_datos, 3, "parcial2", "7.5")
        Responder(DialogResult.OK)
        f.b_guardar.PerformClick()
        Cierto(Mensajes.Last.Contains("FECHA DE APLICACIÓN"), "falta la fecha")
        f.dtp_fecha_aplicacion.Checked = True : f.dtp_fecha_aplicacion.Value = #11/2/2026#
        f.dtp_fecha_entrega.Checked = True : f.dtp_fecha_entrega.Value = #11/5/2026#
        f.b_guardar.PerformClick()
        Dim DT As DataTable = Consulta("SELECT clave_unica, calificacion, publicada FROM alumnos_parciales WHERE clave_grupo = 'C67' AND numero_parcial = 2 ORDER BY clave_unica")
        Igual(5, DT.Rows.Count, "un renglón por alumno con calificación; lo publicado se queda")
        Igual("07.5", CStr(DT.Select("clave_unica = 100004")(0)("calificacion")).Trim, "la capturada")
        Igual(0, CInt(DT.Select("clave_unica = 100004")(0)("publicada")), "sin publicar")
        Cierto(f.dgv_datos.Rows(3).Cells("parcial2").ReadOnly AndAlso Not f.b_guardar.Enabled, "lo guardado se bloquea")
        f.dgv_datos.Rows(3).Cells("parcial2").Value = ""
        f.b_guardar.PerformClick()
        Igual(0, Consulta("SELECT 1 FROM alumnos_parciales WHERE clave_grupo = 'C67' AND numero_parcial = 2 AND clave_unica = 100004").Rows.Count, "borrada la que se vació")
    End Sub

    Public Sub Cancelar_regresa_lo_guardado()
        Dim f As FCapturaCalificaciones = Abrir(2)
        Capturar(f.dgv_datos, 0, "parcial2", "5")
        Responder(DialogResult.Yes)
        Clic(f.b_cancelar)
        Igual("9", CStr(f.dgv_datos.Rows(0).Cells("parcial2").Value).Trim, "la calificación guardada")
        Cierto(Not f.b_guardar.Enabled, "nada que guardar")
    End Sub

    Public Sub Salir_y_cerrar_piden_confirmacion()
        Dim f As FCapturaCalificaciones = Abrir(2)
        f.Close()
        Cierto(f.Visible, "el primer cierre se cancela")
        Responder(DialogResult.No)
        f.Close()
        Cierto(f.Visible AndAlso Mensajes.Last.Contains("Está seguro que desea SALIR"), "se pregunta y se queda")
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
            Cierto(moroso.ReadOnly, "bloqueado")
            Igual(Color.Yellow, f.dgv_datos.Rows(3).Cells("parcial2").Style.BackColor, "100004 tiene prórroga")
            f.dgv_datos.CurrentCell = moroso
            Responder(DialogResult.OK)
            GetType(DataGridView).GetMethod("OnCellClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f.dgv_datos, New Object() {New DataGridViewCellEventArgs(moroso.ColumnIndex, 4)})
            Application.DoEvents()
            Cierto(Mensajes.Last.Contains("Artículo 14") AndAlso Mensajes.Last.Contains("El alumno 100067 Tiene Calificacion : 6"), "el reglamento y la calificación guardada")
        Finally
            Consulta("UPDATE ciclo_escolar SET pagos_captura_parciales = 0 WHERE periodo = '01'")
        End Try
    End Sub

    Public Sub Calcular_promedia_los_parciales_de_quien_los_tiene_todos()
        Dim f As FCapturaCalificaciones = Abrir(0, caso:=4)
        Igual("calificacion", f.dgv_datos.CurrentCell.OwningColumn.Name, "se captura el ordinario")
        Cierto(f.b_calcular.Visible AndAlso Not f.dgv_datos.Columns("faltas1").Visible, "ordinario con cálculo, sin faltas")
        Responder(DialogResult.Yes)
        Responder(DialogResult.OK)
        f.b_calcular.PerformClick()
        Igual("09.0", f.dgv_datos.Rows(0).Cells("calificacion").Value, "promedio de 8, 9 y 10")
        Igual("06.0", f.dgv_datos.Rows(1).Cells("calificacion").Value, "promedio de 6, 7 y 5")
        Cierto(Mensajes.Last.Contains("NO tienen TODOS los PARCIALES"), "avisa de 100004")
        Igual("", Convert.ToString(f.dgv_datos.Rows(3).Cells("calificacion").Value).Trim, "a 100004 le faltan parciales")
        f.dtp_fecha_aplicacion.Checked = True : f.dtp_fecha_aplicacion.Value = #12/10/2026#
        f.dtp_fecha_entrega.Checked = True : f.dtp_fecha_entrega.Value = #12/14/2026#
        f.b_guardar.PerformClick()
        Dim DT As DataTable = Consulta("SELECT clave_unica, calificacion, estado_materia FROM kardex WHERE clave_grupo = 'C67' AND clave_tipo_examen = 1 ORDER BY clave_unica")
        Igual("100001 09.0 A,100002 06.0 A,100003 09.0 A,100067 06.0 A", String.Join(",", DT.Rows.Cast(Of DataRow).Select(Function(r) r(0) & " " & CStr(r(1)).Trim & " " & r(2))), "el ordinario en el kardex")
    End Sub

    Public Sub Ver_parciales_los_oculta_y_los_vuelve_a_mostrar()
        Dim f As FCapturaCalificaciones = Abrir(0, "011", tipo:=9)
        Cierto(f.b_ver_parciales.Visible AndAlso f.dgv_datos.Columns("parcial1").Visible, "se ven")
        f.b_ver_parciales.PerformClick()
        Cierto(Not f.dgv_datos.Columns("parcial1").Visible AndAlso Not f.dgv_datos.Columns("parcial2").Visible, "ocultos")
        f.b_ver_parciales.PerformClick()
        Cierto(f.dgv_datos.Columns("parcial2").Visible, "otra vez")
    End Sub

    Public Sub Corregir_la_ponderacion_abre_el_examen_o_vuelve_a_promediar()
        Responder(DialogResult.OK)
        Dim f As FCapturaCalificaciones = Abrir(0, caso:=Comunes.CASOS_MEDICINA.TOMANDO_PARCIALES)
        Cierto(Mensajes.Last.Contains("Se Termino el Proceso de Calculo"), "al abrir se promedian los parciales")
        Igual("09.0", f.dgv_datos.Rows(0).Cells("calificacion").Value)
        Cierto(f.dgv_datos.Columns("calificacion").ReadOnly AndAlso f.b_CambiarPonderacion.Visible AndAlso f.b_CambiarPonderacion.Enabled, "calculada; se puede corregir")
        Hacer(Sub(d)
                  CType(d, FCorregir).chb_examen_ordinario.CheckState = CheckState.Checked
                  CType(d, FCorregir).b_aceptar.PerformClick()
              End Sub)
        f.b_CambiarPonderacion.PerformClick()
        Cierto(Not f.dgv_datos.Columns("calificacion").ReadOnly, "se captura el examen ordinario")
        f.dgv_datos.Rows(0).Cells("calificacion").Value = "05.0"
        Hacer(Sub(d)
                  CType(d, FCorregir).chb_promedio_parcial.CheckState = CheckState.Checked
                  CType(d, FCorregir).b_aceptar.PerformClick()
              End Sub)
        Responder(DialogResult.OK)
        f.b_CambiarPonderacion.PerformClick()
        Igual("09.0", f.dgv_datos.Rows(0).Cells("calificacion").Value, "promediado otra vez")
        Cierto(f.dgv_datos.Columns("calificacion").ReadOnly, "y bloqueado")
    End Sub

    Public Sub Recalcular_en_Derecho_promedia_a_quien_tiene_todos_los_parciales()
        Dim f As New FCapturaCalificaciones(Cadena, "2026-2027", "01", "6767", "D67", "5555", "captura", Comunes.TIPOSEXAMEN_MEDICINA.ORDINARIO, _
                                            "Derecho de Ejemplo", "Profesor de Ejemplo", "7-8", 1, 3, True, "001", 2018, "020", "1"c, New ArrayList, "Profesores")
        f.Show()
        Application.DoEvents()
        Cierto(f.bRecalcular.Visible AndAlso f.dgv_datos.Rows(1).Cells("calificacion").ReadOnly, "Derecho anterior a 2019; 100002 sin parciales bloqueado")
        Responder(DialogResult.OK)
        f.bRecalcular.PerformClick()
        Igual("08.0", f.dgv_datos.Rows(0).Cells("calificacion").Value, "promedio de 7, 8 y 9")
        Cierto(Mensajes.Last.Contains("NO tienen TODOS los PARCIALES") AndAlso f.b_guardar.Enabled, "avisa de 100002; se puede guardar")
    End Sub

    Public Sub Sin_parcial_sin_alumnos_o_sin_parciales_avisa()
        Responder(DialogResult.OK)
        Dim f As FCapturaCalificaciones = Abrir(4)
        Cierto(Mensajes.Last.Contains("Esta materia solo tiene 3 parciales") AndAlso (f.IsDisposed OrElse Not f.Visible), "no hay parcial 4")
        Responder(DialogResult.OK)
        f = New FCapturaCalificaciones(Cadena, "2026-2027", "01", "1234", "X00", "5555", "captura", Comunes.TIPOSEXAMEN_MEDICINA.PARCIAL_1, _
                                       "Materia de Ejemplo", "Profesor de Ejemplo", "7-8", 1, 3, False, "001", 2020, "015", "1"c, New ArrayList, "Profesores")
        f.Show()
        Application.DoEvents()
        Cierto(Mensajes.Last.Contains("No se encontraron datos") AndAlso (f.IsDisposed OrElse Not f.Visible), "grupo sin alumnos")
        Responder(DialogResult.OK)
        f = New FCapturaCalificaciones(Cadena, "2026-2027", "01", "6767", "E67", "5555", "captura", Comunes.TIPOSEXAMEN_MEDICINA.ORDINARIO, _
                                       "Derecho de Ejemplo", "Profesor de Ejemplo", "7-8", 1, 3, True, "001", 2018, "020", "1"c, New ArrayList, "Profesores")
        f.Show()
        Application.DoEvents()
        Cierto(Mensajes.Last.Contains("Faltan alumnos con los: 3 parciales") AndAlso f.Visible AndAlso f.dgv_datos.Columns("calificacion").ReadOnly, "Derecho sin parciales: a la vista y bloqueado")
    End Sub

End Module
