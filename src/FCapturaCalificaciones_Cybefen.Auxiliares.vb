Imports ComunesCalif.Comunes

Partial Public Class FCapturaCalificaciones_Cybefen
    Inherits System.Windows.Forms.Form

    'DECLARACION DE VARIABLES

    'DESCRIPCION: Regresa Verdadero
    '.           si se trata de parcial u ordinario
    '.           En caso de que sea ordinario
    '.           Regresa verdadero si el tipo es
    '.           promedio, parciales o filtro
    '.           contra calificaciones faltantes
    '        Si se trata de parcial o ordinario
    '        Si está parcializada retorna
    '        falso, si no está parcializada
    '        retorna verdadero
    Private Function Es_Parcial( _
        ByVal ordinario As Boolean, _
        ByVal obj_tipo_examen As TIPOSEXAMEN_MEDICINA, _
        ByVal sumar_indice_examenes As Short) As Object
        If ordinario = False OrElse _
            (ordinario = True AndAlso _
            (obj_tipo_examen = TIPOSEXAMEN_MEDICINA.ID_PARCIAL OrElse _
            obj_tipo_examen = TIPOSEXAMEN_MEDICINA.PARCIAL_ORDINARIO)) Then
            Return True
        ElseIf Me.ordinario AndAlso _
            (Not (obj_tipo_examen <> TIPOSEXAMEN_MEDICINA.PARCIAL_1 + sumar_indice_examenes _
                AndAlso obj_tipo_examen <> TIPOSEXAMEN_MEDICINA.PARCIAL_2 + sumar_indice_examenes _
                AndAlso obj_tipo_examen <> TIPOSEXAMEN_MEDICINA.PARCIAL_3 + sumar_indice_examenes) _
                OrElse obj_tipo_examen = TIPOSEXAMEN_MEDICINA.PARCIAL_4 + sumar_indice_examenes) Then
            Return False
        Else
            Return True
        End If
    End Function

    'DESCRIIPCION: Si se trata de parcial u ordinario
    '.           va hacia las funciones de ordinario
    '.           En caso de que sea ordinario
    '.           muestra como títulos los botones
    '.           de parcializadas
    '.           Si está parcializada muestra las
    '.           banderas de parciales y ocultas
    '.           Si no está parcializada muestra
    '.           las banderas de ordinarios y ocultas
    Private Sub Ajustar_Ocultar_Botones( _
           ByVal existe_parcial_ordinario As Boolean, _
           ByVal existe_promedio_parcial As Boolean, _
           ByVal existe_ordinario As Boolean, _
           ByVal existe_parciales As Boolean, _
           ByVal inicial As Boolean, _
           ByVal obj_tipo_examen As Short)
        If ordinario = False Then
            b_prom_parcial.Visible = True
            b_prom_parcial.Enabled = False
            b_prom_parcial.Visible = False
            b_prom_parcial.Refresh()

            b_parc_ordinario.Visible = True
            b_parc_ordinario.Enabled = True
            b_parc_ordinario.Text = "PARCIAL " + Regresar_Num_Parcial(obj_tipo_examen)
            b_parc_ordinario.Refresh()

            b_ordinario.Visible = False
            b_ordinario.Enabled = False
            b_ordinario.Refresh()
        Else
            If obj_tipo_examen = TIPOSEXAMEN_MEDICINA.ID_PARCIAL Then
                b_prom_parcial.Visible = True
                b_prom_parcial.Enabled = True
                b_prom_parcial.Refresh()

                b_parc_ordinario.Visible = False
                b_parc_ordinario.Enabled = False
                b_parc_ordinario.Refresh()

                b_ordinario.Visible = False
                b_ordinario.Enabled = False
                b_ordinario.Refresh()
            ElseIf obj_tipo_examen = TIPOSEXAMEN_MEDICINA.PARCIAL_ORDINARIO Then
                b_prom_parcial.Visible = True
                b_prom_parcial.Enabled = False
                b_prom_parcial.Refresh()

                b_parc_ordinario.Visible = True
                b_parc_ordinario.Enabled = True
                b_parc_ordinario.Refresh()

                b_ordinario.Visible = False
                b_ordinario.Enabled = False
                b_ordinario.Refresh()
            ElseIf obj_tipo_examen = TIPOSEXAMEN_MEDICINA.ORDINARIO Then
                If bandera_es_servicio_social Then
                    b_prom_parcial.Visible = False
                    b_prom_parcial.Enabled = False
                    b_prom_parcial.Refresh()

                    b_parc_ordinario.Visible = False
                    b_parc_ordinario.Enabled = False
                    b_parc_ordinario.Refresh()

                    b_ordinario.Visible = True
                    b_ordinario.Enabled = True
                    b_ordinario.Refresh()
                    b_ordinario.Location = New System.Drawing.Point(80, 30)
                Else
                    b_prom_parcial.Visible = True
                    b_prom_parcial.Enabled = False
                    b_prom_parcial.Refresh()

                    b_parc_ordinario.Visible = True
                    b_parc_ordinario.Enabled = False
                    b_parc_ordinario.Refresh()

                    b_ordinario.Visible = True
                    b_ordinario.Enabled = False
                    b_ordinario.Refresh()
                End If
            End If
        End If
    End Sub

    'DESCRIPCION: Ubica el renglón que 
    '.           será utilizado
    '.           para la captura
    '.           de calificaciones
    Private Sub Ubica_Renglon_Captura(ByVal col_habilitar As COLUMNAS, ByRef iniciar_validacion As Boolean, _
        ByRef dgv_datos As System.Windows.Forms.DataGridView, ByRef col_modificando As Short, _
        ByRef ren_modificando As Short)
        col_modificando = col_habilitar
        ren_modificando = 0
        If dgv_datos.Rows.Count > 0 Then
            If facultad = "020" OrElse facultad = "009" Then
                Dim renglon As Short = ren_modificando
                Dim se_pudo As Boolean = False
                For i As Short = 0 To dgv_datos.RowCount - 1
                    'Va bajando el renglón. Si encuentra una
                    'calificación nula o distinta de SD, ahí detiene la
                    'búsqueda y deja seleccionado ese renglón
                    If dgv_datos.Rows(renglon).Cells(col_habilitar).Value IsNot DBNull.Value AndAlso dgv_datos.Rows(renglon).Cells(col_habilitar).Value.ToString.Trim <> "SD" Then
                        se_pudo = True
                        Exit For
                    ElseIf dgv_datos.Rows(renglon).Cells(col_habilitar).Value Is DBNull.Value Then
                        se_pudo = True
                        Exit For
                    Else
                        'Se debe buscar el siguiente renglón
                        renglon = renglon + 1
                    End If
                Next
                If se_pudo = True Then
                    'Se encontró el renglón, 
                    'se modificará ese renglón
                    ren_modificando = renglon
                Else
                    ren_modificando = 0
                End If
                'Ahora se debe seleccionar 
                'la celda a modificar
                dgv_datos.Rows(ren_modificando).Cells(col_habilitar).Selected = True
            Else
                dgv_datos.Rows(ren_modificando).Cells(col_habilitar).Selected = True
            End If
            dgv_datos.Focus()
        Else
            MessageBox.Show("Ocurrió un error no controlado", "AVISO", _
                MessageBoxButtons.OK, MessageBoxIcon.Warning)
            salirr = SALIDA.SALIR_ERROR
            Me.Close()
            Exit Sub
        End If
        'Ya se puede hacer la validación
        iniciar_validacion = True
        Me.iniciar_validacion = False
        Me.iniciar_validacion = True
    End Sub

    'DESCRIPCION: REGRESA LA LISTA INICIAL
    '.           DE CALIFICACIONES ACTUALIZADA
    Private Function Modifica_Lista_Inicial(ByVal lista_calificaciones_inicial As ArrayList, _
        ByVal dgv_datos As System.Windows.Forms.DataGridView, ByVal col_actual As Short, _
        ByVal es_ordinario As Boolean, ByVal facultad As String, ByVal existe_parcial_ordinario As Boolean, _
        ByVal existe_promedio_parcial As Boolean, ByVal existe_ordinario As Boolean) As ArrayList
        If dgv_datos.DataSource IsNot Nothing AndAlso _
             dgv_datos.Rows.Count > 0 AndAlso _
             lista_calificaciones_inicial IsNot Nothing AndAlso _
             lista_calificaciones_inicial.Count > 0 Then
            'Este método solamente actualizará las calificaciones.
            'en la misma columna de donde pasó la información.
            For i As Short = 0 To dgv_datos.RowCount - 1
                lista_calificaciones_inicial = Actualiza_Lista_Calificaciones_Inicial(dgv_datos.Rows(i), lista_calificaciones_inicial, es_ordinario, facultad, col_actual, existe_parcial_ordinario, existe_promedio_parcial, existe_ordinario)
            Next
        End If
        Return lista_calificaciones_inicial
    End Function

    'DESCRIPCION: Si elementos en la lista
    '.           concuerda con la clave única
    '.           actualiza el elemento con los
    '.           nuevos valores
    Private Function Actualiza_Lista_Calificaciones_Inicial(ByVal obj As DataGridViewRow, _
        ByVal lista As ArrayList, ByVal es_ordinario As Boolean, ByVal facultad As String, _
        ByVal col As Short, ByVal existe_parcial_ordinario As Boolean, _
        ByVal existe_promedio_parcial As Boolean, ByVal existe_ordinario As Boolean) As ArrayList
        Dim obj_new_calxalumno As CALXALUMNO = Nothing
        'Acuérdate de que las variables necesitan ser inicializadas
        'En una asignación del tipo: 
            'variable (parametro) = Integer.Parse(variable a la que se le van a copiar los datos) 
            Dim calificacion As String = ""
            Dim calificacion_checar As String = "NA"
            Dim calificacion_num As Short = 0
            Dim calificacion_sd_ord As String = ""
            Dim calificacion_sd_ord_checar As String = "NA"
            Dim calificacion_sd As String = ""
            Dim calificacion_sd_checar As String = "NA"
            For i As Short = 0 To lista.Count - 1
                If obj.Cells("clave_unica").Value = CType(lista(i), CALXALUMNO).clave_unica Then
                    If facultad = "020" Then
                        calificacion_sd_ord = Regresa_Calificacion2(obj, col - 2, calificacion_sd_ord_checar)
                    ElseIf facultad = "009" Then
                        'Las calificaciones parciales SD las registra
                        'ahí mismo, sin embargo una SD ordinario cuando se hizo por primera
                        'vez estaba en su parcial correspondiente, ahora se encontraría 2 renglones
                        'antes a la columna que se está calificando
                        If existe_promedio_parcial = False OrElse _
                        (existe_promedio_parcial AndAlso _
                         existe_parcial_ordinario = False) Then
                            'Primera captura o 
                            'existe_promedio pero no parcial ordinario
                            calificacion_sd_ord = Regresa_Calificacion2(obj, col, calificacion_sd_ord_checar)
                            calificacion_sd = Regresa_Calificacion2(obj, col + 2, calificacion_sd_checar)
                            calificacion = Regresa_Calificacion2(obj, col + 4, calificacion_checar)
                        ElseIf existe_promedio_parcial = True AndAlso _
                            existe_parcial_ordinario = True AndAlso _
                            existe_ordinario = False Then
                            'Siguiente renglón donde se calificó por segunda vez
                            calificacion_sd_ord = Regresa_Calificacion2(obj, col - 2, calificacion_sd_ord_checar)
                            calificacion_sd = Regresa_Calificacion2(obj, col, calificacion_sd_checar)
                            calificacion = Regresa_Calificacion2(obj, col + 2, calificacion_checar)
                        Else
                            'Calificación de ordinario. Se encontraba hasta 4 renglones atrás
                            'dos de parcial ordinario y 2 de promedio parcial
                            calificacion_sd_ord = Regresa_Calificacion2(obj, col - 4, calificacion_sd_ord_checar)
                            calificacion_sd = Regresa_Calificacion2(obj, col - 2, calificacion_sd_checar)
                            calificacion = Regresa_Calificacion2(obj, col, calificacion_checar)
                        End If
                    Else
                        calificacion = Regresa_Calificacion(obj, col, calificacion_num)
                    End If
                    obj_new_calxalumno = New CALXALUMNO(CStr(obj.Cells("clave_unica").Value), calificacion, _
                        calificacion_num, calificacion_checar, calificacion_sd_ord, calificacion_sd_ord_checar, calificacion_sd, calificacion_sd_checar)
                    lista.RemoveAt(i)
                    lista.Insert(i, obj_new_calxalumno)
                End If
            Next
            Return lista
    End Function

    'DESCRIPCION: Segun la bandera regresa
    '            El tipo de examen a aplicar
    '            Las banderas hará referencia
    '            a si es que existe exámenes
    '            con cierto tipo de status
    '            En caso de que sea ordinario
    '            regresa PROM, PARCIAL, O ORD
    '            Si es parcial simplemente
    '            regresa PARCIAL
    Private Function Actualiza_TipoExamen(ByVal obj_tipo_examen As TIPOSEXAMEN_MEDICINA, _
        ByVal existe_parcial_ordinario As Boolean, ByVal existe_promedio_parcial As Boolean, _
        ByVal existe_ordinario As Boolean, ByVal ordinario As Boolean) As TIPOSEXAMEN_MEDICINA
        If ordinario Then
            If (existe_promedio_parcial = False And existe_ordinario = False) OrElse _
                (existe_promedio_parcial AndAlso existe_parcial_ordinario = False) Then
                Return TIPOSEXAMEN_MEDICINA.ID_PARCIAL
            ElseIf existe_promedio_parcial AndAlso _
                existe_parcial_ordinario AndAlso existe_ordinario = False Then
                Return TIPOSEXAMEN_MEDICINA.PARCIAL_ORDINARIO
            Else
                Return TIPOSEXAMEN_MEDICINA.ORDINARIO
            End If
        Else
            Return obj_tipo_examen
        End If
    End Function

    'DESCRIPCION: Si el botón al que se hizo alusión
    '            no está habilitado no hace nada
    '.           En caso de estar habilitado cambia
    '.           el color del background a azul
    Private Sub b_ver_parciales_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles b_ver_parciales.MouseLeave
        b_ver_parciales.ForeColor = Color.Blue
        b_ver_parciales.BackColor = Color.White
    End Sub

    'DESCRIPCION: Si el botón al que se hizo alusión
    '            está habilitado el color 
    '.           del background es azul
    Private Sub b_ver_parciales_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles b_ver_parciales.MouseMove
        b_ver_parciales.ForeColor = Color.White
        b_ver_parciales.BackColor = Color.Blue
    End Sub

    'DESCRIPCION: Modifica el formato del botón, cuando el mouse le pasa por arriba
    Private Sub b_salir_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles b_salir.MouseLeave
        b_salir.ForeColor = Color.Red
        b_salir.BackColor = Color.White
    End Sub

    'DESCRIPCION: Modifica el formato del botón, cuando el mouse le pasa por arriba
    Private Sub b_salir_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles b_salir.MouseMove
        b_salir.ForeColor = Color.White
        b_salir.BackColor = Color.Red
    End Sub

    'DESCRIPCION: Modifica el formato del botón, 
    '.           cuando el mouse le pasa por arriba
    Private Sub b_prom_parcial_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles b_prom_parcial.MouseLeave
        b_prom_parcial.ForeColor = Color.Blue
        b_prom_parcial.BackColor = Color.White

    End Sub

    'DESCRIPCION: Modificaciones para el cambio de color de los botones
    '.           cuando se va acercando el mouse por encima del botón
    Private Sub b_prom_parcial_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles b_prom_parcial.MouseMove
        b_prom_parcial.ForeColor = Color.White
        b_prom_parcial.BackColor = Color.Blue

    End Sub

    'DESCRIPCION: Modifica el formato del botón, cuando el mouse le pasa por arriba
    Private Sub b_parc_ordinario_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles b_parc_ordinario.MouseLeave
        b_parc_ordinario.ForeColor = Color.Blue
        b_parc_ordinario.BackColor = Color.White

    End Sub

    'DESCRIPCION: Modifica el formato del botón, cuando el mouse le pasa por arriba
    Private Sub b_parc_ordinario_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles b_parc_ordinario.MouseMove
        b_parc_ordinario.ForeColor = Color.White
        b_parc_ordinario.BackColor = Color.Blue

    End Sub

    'DESCRIPCION: Modifica el formato del botón, cuando el mouse le pasa por arriba
    Private Sub b_ordinario_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles b_ordinario.MouseLeave
        b_ordinario.ForeColor = Color.Blue
        b_ordinario.BackColor = Color.White

    End Sub

    'DESCRIPCION: Modifica el formato del botón, cuando el mouse le pasa por arriba
    Private Sub b_ordinario_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles b_ordinario.MouseMove
        b_ordinario.ForeColor = Color.White
        b_ordinario.BackColor = Color.Blue

    End Sub

    'DESCRIPCION: Si la cadena que llega es diferente de vacía,
    '.           le hace el salto de línea
    Private Function Inserta_Error_Calificaciones(ByVal tb_errores As TextBox, ByVal cadena As String) As TextBox
        If tb_errores.Text = "" Then
            tb_errores.Text = cadena
        Else
            tb_errores.Text += vbCrLf + cadena
        End If
        Return tb_errores
    End Function

    'DESCRIPCION: Regresa el número del parcial
    '.           para poder mostrarlo en los botones
    Private Function Regresar_Num_Parcial(ByVal obj_tipo_examen As TIPOSEXAMEN_MEDICINA) As String
        Select Case obj_tipo_examen
            Case TIPOSEXAMEN_MEDICINA.PARCIAL_1
                Return "1"
            Case TIPOSEXAMEN_MEDICINA.PARCIAL_2
                Return "2"
            Case TIPOSEXAMEN_MEDICINA.PARCIAL_3
                Return "3"
            Case TIPOSEXAMEN_MEDICINA.PARCIAL_4
                Return "4"
            Case TIPOSEXAMEN_MEDICINA.PARCIAL_5
                Return "5"
            Case TIPOSEXAMEN_MEDICINA.PARCIAL_6
                Return "6"
            Case Else
                Return ""
        End Select
    End Function

    'DESRIPCION: Chequea estado de acuerdo a estatus de caja checkeada
    Private Sub chb_no_acta_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chb_no_acta.CheckedChanged
        If CType(sender, CheckBox).CheckState = CheckState.Checked Then
            'Cambia el color del texto
            CType(sender, CheckBox).ForeColor = Color.Blue
            'Si está checada quiere decir que existe el
            'acta, mostrará los datos
            tb_no_acta.Visible = True
            'se puede capturar calificaciones
            b_prom_parcial.Enabled = True
            'A su vez el label del número de acta
            'cambia el color de fuente
            lab_no_acta.ForeColor = Color.Blue
            'Envía mensaje para que ésta sea la tabulación
            'de mensaje. No funciona
            tb_no_acta.Focus()
        Else
            CType(sender, CheckBox).ForeColor = Color.Black
            'Como no existe el acta se ocultan los datos
            tb_no_acta.Visible = False
            'Cambia el color la fuente del label
            lab_no_acta.ForeColor = Color.Black
            Try
                dgv_datos.Rows(ren_modificando).Cells(col_modificando).Selected = True
                dgv_datos.Focus()
            Catch ex As Exception

            End Try
        End If
    End Sub

    'DESRIPCION: Chequea estado de acuerdo a estatus de caja checkeada
    Private Sub dtp_fecha_aplicacion_MouseCaptureChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtp_fecha_aplicacion.MouseCaptureChanged
        If CType(sender, DateTimePicker).Checked Then
            lab_fecha_aplicacion.ForeColor = Color.Blue
            lab_fecha_aplicacion.Refresh()
        Else
            lab_fecha_aplicacion.ForeColor = Color.Black
            lab_fecha_aplicacion.Refresh()
        End If
    End Sub

    'DESRIPCION: Chequea estado de acuerdo a estatus de caja checkeada
    Private Sub dtp_fecha_entrega_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtp_fecha_entrega.ValueChanged
        If iniciar_validacion Then
            'Aquí se muestran los botones. La fecha
            'de entrega determina el inicio de
            'la captura de calificaciones. La fecha
            'de aplicación solamente muestra 
            'las calificaciones, no permite la captura
            If CType(sender, DateTimePicker).Checked Then
                If dtp_fecha_aplicacion.Checked Then
                    'Se habilita el botón de captura
                    If obj_tipo_examen = TIPOSEXAMEN_MEDICINA.ID_PARCIAL Then
                        b_prom_parcial.Enabled = True
                        b_prom_parcial.Refresh()
                    ElseIf obj_tipo_examen = TIPOSEXAMEN_MEDICINA.PARCIAL_ORDINARIO Then
                        b_parc_ordinario.Enabled = True
                        b_parc_ordinario.Refresh()
                    ElseIf obj_tipo_examen = TIPOSEXAMEN_MEDICINA.ORDINARIO Then
                        b_ordinario.Enabled = True
                        b_ordinario.Refresh()
                    End If
                End If
                lab_fecha_entrega.ForeColor = Color.Blue
            Else
                'Se debe deshabilitar el botón de captura
                If obj_tipo_examen = TIPOSEXAMEN_MEDICINA.ID_PARCIAL Then
                    b_prom_parcial.Enabled = False
                    b_prom_parcial.Refresh()
                ElseIf obj_tipo_examen = TIPOSEXAMEN_MEDICINA.PARCIAL_ORDINARIO Then
                    b_parc_ordinario.Enabled = False
                    b_parc_ordinario.Refresh()
                ElseIf obj_tipo_examen = TIPOSEXAMEN_MEDICINA.ORDINARIO Then
                    b_ordinario.Enabled = False
                    b_ordinario.Refresh()
                End If
                lab_fecha_entrega.ForeColor = Color.Black
            End If
        End If
    End Sub

    'DESRIPCION: Chequea estado de acuerdo a estatus de caja checkeada
    Private Sub dtp_fecha_entrega_MouseCaptureChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtp_fecha_entrega.MouseCaptureChanged
        If CType(sender, DateTimePicker).Checked Then
            lab_fecha_entrega.ForeColor = Color.Blue
            lab_fecha_entrega.Refresh()
        Else
            lab_fecha_entrega.ForeColor = Color.Black
            lab_fecha_entrega.Refresh()
        End If
    End Sub

    'DESRIPCION: Cuando es ordinaria regresa el
    '            indice de la tabla de fechas
    '            Depende de con lo que contó:
    '            promedio parcial, parcial
    '            ordinario u ordinario
    Private Sub Regresa_IndiceTablaFechaxTipoExamen(ByVal obj_tipo_examen As TIPOSEXAMEN_MEDICINA, _
            ByVal DS_Datos As DataSet, ByRef publicada_tmp As Boolean, ByVal ordinario As Boolean, _
            ByRef publicada_promedio_parcial As Boolean, ByRef indice_tabla_promedio_parcial As TABLAS, _
            ByRef indice_tabla_local As TABLAS, ByRef publicada_parcial_ordinario As Boolean, _
            ByRef indice_tabla_parcial_ordinario As TABLAS, ByRef publicada As Boolean, _
            ByRef indice_tabla_ordinario As TABLAS)
        'Se ve el tipo de exámen
        Select Case obj_tipo_examen
            Case TIPOSEXAMEN_MEDICINA.ID_PARCIAL, TIPOSEXAMEN_MEDICINA.PARCIAL_ORDINARIO, TIPOSEXAMEN_MEDICINA.PARCIAL_1
                If Esta_Examen_Publicado_Parciales(DS_Datos, TIPOSEXAMEN_MEDICINA.ID_PARCIAL, publicada_tmp, ordinario) Then
                    publicada_promedio_parcial = publicada_tmp
                    indice_tabla_promedio_parcial = TABLAS.FECHAS_P1
                    'Se  marca que tipo de parcial se va a manejar
                    'de acuerdo a las políticas, la única bandera confiable
                    'para todos los casos es esta bandera
                    indice_tabla_local = indice_tabla_promedio_parcial
                Else
                    indice_tabla_promedio_parcial = TABLAS.FECHAS_P11
                End If
                If Esta_Examen_Publicado_Parciales(DS_Datos, TIPOSEXAMEN_MEDICINA.PARCIAL_ORDINARIO, publicada_tmp, ordinario) Then
                    publicada_parcial_ordinario = publicada_tmp
                    indice_tabla_parcial_ordinario = TABLAS.FECHAS_P1
                    'Se marca que tipo de parcial se va a manejar
                    'de acuerdo con las políticas
                    indice_tabla_local = indice_tabla_parcial_ordinario
                Else
                    indice_tabla_parcial_ordinario = TABLAS.FECHAS_P11
                End If
                If Esta_Examen_Publicado(DS_Datos, TIPOSEXAMEN_MEDICINA.ORDINARIO, publicada_tmp, ordinario) Then
                    publicada = publicada_tmp
                    indice_tabla_ordinario = TABLAS.FECHAS_ORDINARIO
                    indice_tabla_local = indice_tabla_ordinario
                Else
                    indice_tabla_ordinario = TABLAS.FECHAS_P11
                End If
        End Select
    End Sub

    'DESCRIPCION: Regresa el número de acta
    Private Sub Regresa_No_Acta(ByRef no_acta As String, ByVal row As DataRow, ByRef chb_no_acta As CheckBox, _
                                ByRef tb_no_acta As TextBox)
        If row("numero_acta") IsNot Nothing AndAlso _
                row("numero_acta") IsNot DBNull.Value AndAlso _
                row("numero_acta").ToString.Trim <> "" Then
            'Cuando se obtiene el primer objeto se carga
            'el número de acta ordinaria
            tb_no_acta.Text = row("numero_acta")
            tb_no_acta.Visible = True
            chb_no_acta.Checked = True
        End If
    End Sub

    'DESCRIPCION: Transforma los examenes a promedio
    '.           consolida y semi para poder 
    '.           Obtener los datos iniciales
    Private Function Ajustar_Obj_Tipo_Examen_inicial(ByVal obj_tipo_examen As TIPOSEXAMEN_MEDICINA) As TIPOSEXAMEN_MEDICINA
        If obj_tipo_examen = TIPOSEXAMEN_MEDICINA.PARCIAL_1 OrElse obj_tipo_examen = TIPOSEXAMEN_MEDICINA.PARCIAL_ORDINARIO Then
            obj_tipo_examen = TIPOSEXAMEN_MEDICINA.ID_PARCIAL
        ElseIf obj_tipo_examen = TIPOSEXAMEN_MEDICINA.PARCIAL_2 Then
            obj_tipo_examen = TIPOSEXAMEN_MEDICINA.SEMI
        End If
        Return obj_tipo_examen
    End Function

    'DESCRIPCION: Asigna fechas de aplicación y entrega
    '.           Cuando se haya calificado, si es el caso
    Private Sub Asigna_Fechas(ByVal indice_tabla_local As Short, ByVal DT_FECHAS As DataTable, _
        ByVal clave_materia As String, _
        ByVal obj_tipo_examen As TIPOSEXAMEN_MEDICINA, _
        ByVal ordinario As Boolean, ByVal publicada As Boolean, _
        ByRef dtp_fecha_aplicacion As DateTimePicker, _
        ByRef dtp_fecha_entrega As DateTimePicker, _
        ByRef lab_fecha_aplicacion As Label, _
        ByRef lab_fecha_entrega As Label, ByVal mes As Short, _
        ByRef no_acta_ord As String)
        Dim fecha_aplicacion As String = ""
        Dim fecha_entrega As String = ""
        Dim fecha_acta_ord As String = ""
        Dim problemas_fechas As Boolean = False
        OBJ_COMUNES_CALIF.Regresa_FechaxIndice_tabla(indice_tabla_local, DT_FECHAS, clave_materia, _
                                                     obj_tipo_examen, ordinario, publicada, _
                                                     fecha_aplicacion, fecha_entrega, mes, clave_grupo, _
                                                     My.Settings.conexion, Me.clave_ciclo_escolar, Me.periodo, _
                                                     Me.plan, Me.carrera, Me.rpe_profesor, no_acta_ord, _
                                                     fecha_acta_ord, problemas_fechas, salirr)
        If problemas_fechas Then
            MessageBox.Show("Ocurrió un error al cargar las fechas." + vbCrLf + _
                "La aplicación será cerrada.", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Close()
            Exit Sub
        End If
        If fecha_aplicacion <> "" Then
            'Se asignan las fechas en los datatime picker
            'De acuerdo a la información que se obtuvo
            dtp_fecha_aplicacion.Value = CDate(fecha_aplicacion)
            dtp_fecha_aplicacion.Checked = True
            lab_fecha_aplicacion.ForeColor = Color.Blue
        End If
        'Si existe una fecha de entrega,
        'quiere decir que ya han sido capturadas
        'Si tiene fecha entrega pero no tiene
        'fecha de aplicación, el programa arrojaría
        'problemas, puesto que es requerido que haya 
        'una fecha de aplicación previa a la
        'fecha de entrega. En todo caso es evitado
        If fecha_entrega <> "" Then
            dtp_fecha_entrega.Value = CDate(fecha_entrega)
            dtp_fecha_entrega.Checked = True
            lab_fecha_entrega.ForeColor = Color.Blue

        End If
    End Sub

    'DESRIPCION: Crea Datagrid para 
    '.           poder llenarlo con 
    '.           la lista de alumnos
    '.           y los respectivos
    '.           exámenes
    Private Function Crea_DataGridView(ByRef dgv_datos As DataGridView, _
            ByVal parcialesxmateria As Short) As DataTable
        'Se prepara DataGrid poniendo datatable 
        'como fuente de datos
        Dim DT_datagrid As DataTable = Crea_Columnas_DataTablexCodigo(parcialesxmateria)
        dgv_datos.DataSource = Nothing
        dgv_datos.DataSource = DT_datagrid
        'Se preparan las columnas del datagrid
        dgv_datos = Prepara_Columnas_DataGridView(dgv_datos, parcialesxmateria)
        Return DT_datagrid
    End Function

    'DESRIPCION: Lleña el DataTable
    Private Function LLena_DT_datagrid(ByVal DT_datagrid As DataTable, _
    ByVal ds_datos As DataSet, ByVal obj_tipo_examen As TIPOSEXAMEN_MEDICINA, _
    ByRef existen_calificaciones As Boolean, _
    ByRef no_acta_ord As String, _
    ByRef fecha_acta_ord As String, _
    ByVal facultad As String, _
    ByVal num_examenes As Short, _
    ByVal ordinario As Boolean, _
    ByRef existe_parcial_ordinario As Boolean, _
    ByRef existe_promedio_parcial As Boolean, _
    ByRef existe_ordinario As Boolean, _
    ByRef existe_parciales As Boolean, _
    ByRef existe_parcial_extraordinario As Boolean, _
    ByRef dgv_datos As DataGridView) As DataTable
        If ds_datos.Tables(TABLAS.CALIFICACIONES) IsNot Nothing AndAlso _
            ds_datos.Tables(TABLAS.CALIFICACIONES).Rows.Count > 0 Then
            'Si hay datos, se realiza el llenado
            For j As Short = 0 To ds_datos.Tables(TABLAS.CALIFICACIONES).Rows.Count - 1
                DT_datagrid = Inserta_Renglones_DataTablexCodigo(ds_datos.Tables(TABLAS.CALIFICACIONES).Rows(j), DT_datagrid, j, _
                                               ds_datos, obj_tipo_examen, existen_calificaciones, _
                                               no_acta_ord, fecha_acta_ord, facultad, parcialesxmateria, _
                                               ordinario, existe_parcial_ordinario, existe_promedio_parcial, existe_ordinario, _
                                               existe_parciales, existe_parcial_extraordinario)
                'Se le dan colores alternados a las filas
                If j Mod 2 = 0 Then
                    dgv_datos.Rows(j).DefaultCellStyle.BackColor = Color.LightCyan
                End If
            Next
        End If
        Return DT_datagrid
    End Function

    'DESCRIPCION: Responde con falso si no todos los alumnos
    '.           que ya fueron calificados. No liberarán
    '.           el acceso a los exámenes. Regresa verdadero
    '.           en el caso de que todos los exámenes estén
    '.           liberados o sí haya calificaciones contenidas
    Private Function Estan_Pendientes_Publicar(ByVal existen_calificaciones As Boolean, _
                    ByVal ds_datos As DataSet, ByVal obj_tipo_examen As TIPOSEXAMEN_MEDICINA, _
                    ByVal ordinario As Boolean) As Object
        If existen_calificaciones = False Then
            'Si existe el caso de que no todo
            'ha sido capturado
            If BuscaCalificacionesNoPublicadas(ds_datos.Tables(2), obj_tipo_examen, Me.facultad, ordinario) = False Then
                'No existen calificaciones. Existe por lo menos una
                'que no ha sido publicada
                Return False
            End If
        End If
        Return True
    End Function

    'DESCRIPCION: Finaliza settings para colocar
    '.           correctamente el datagridview
    Private Function Finaliza_Configuracion_DataGridView(ByVal DT_datagrid As DataTable, _
                                                ByVal dgv_datos As DataGridView) As DataGridView
        'Se ordenan los renglones en forma descendente
        dgv_datos = Ordenar_ColorearRenglon(DT_datagrid, dgv_datos, Color.LightCyan, False)
        dgv_datos.Refresh()
        'Des-selecciona las filas
        dgv_datos.ClearSelection()
        'lo inicializa en modo edicion
        dgv_datos.EditMode = DataGridViewEditMode.EditOnEnter
        Return dgv_datos
    End Function

    'DESCRIPCION: Maneja la muestra
    '.           del diálogo para capturar
    '.           clases impartidas para los exámenes
    '.           promedio, parcial consolidado
    '.           y semi
    Private Sub Mostrar_Dialogo_NoClases(ByVal mostrar_dialogo As Boolean, _
        ByVal ordinario As Boolean, _
        ByVal obj_tipo_examen As TIPOSEXAMEN_MEDICINA, ByRef iniciar_validacion As Boolean, _
        ByRef no_clases_impartidas As Short, ByRef no_clases_p1 As Short)
        'Aquí solamente se carga el
        'Dialog para obtener las clases
        'impartidas
        If mostrar_dialogo Then
            If ordinario = False Then
                'Si es examen normal (diferente a ordinarios y extraordin)
                'muestra pantalla de no clases impartidas
                Dim obj_no_clases As New FClasesImpartidas(obj_tipo_examen)
                no_clases_impartidas = obj_no_clases.Carga_Dialogo(iniciar_validacion)
                If obj_no_clases IsNot Nothing Then
                    obj_no_clases.Dispose()
                    obj_no_clases = Nothing
                End If
                no_clases_p1 = no_clases_impartidas
            End If
        End If
    End Sub

    Private Sub b_corregir_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles b_corregir.MouseLeave
        b_corregir.ForeColor = Color.Orange
        b_corregir.BackColor = Color.White
    End Sub

    Private Sub b_corregir_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles b_corregir.MouseMove

        b_corregir.ForeColor = Color.White
        b_corregir.BackColor = Color.Orange
    End Sub

End Class
