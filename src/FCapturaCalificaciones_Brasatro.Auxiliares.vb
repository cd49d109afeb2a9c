' Support routines for a grade-capture form. They work out which exam stage is being captured: the
' partial average, the partial-ordinary, the ordinary, or a numbered partial when not in ordinario
' mode. From that they set which capture button is shown and enabled, and which date table and
' dates apply. They also build, fill and position the grades grid, and keep an initial list of
' each student's grades in step with it. They share form fields such as ordinario, facultad,
' obj_tipo_examen, iniciar_validacion and the current capture row and column. The entrega-date
' handler does nothing until Ubica_Renglon_Captura sets iniciar_validacion, and LLena_DT_datagrid
' tints grid rows by index, so the grid must already be bound to the table it fills, as
' Crea_DataGridView does.
Imports ComunesCalif

Partial Public Class FCapturaCalificaciones_Brasatro
    Inherits System.Windows.Forms.Form

    'Parametros de entrada

    'Variables de manejo del requisitado del dgv

    'guarda los campos en su estado original

    Private Function Es_Parcial(ByVal ordinario As Boolean, ByVal obj_tipo_examen As Comunes.TIPOSEXAMEN_MEDICINA, ByVal sumar_indice_examenes As Short)
        ' True when not ordinario, or when the type is PROM_PARCIAL or PARC_ORD. In ordinario,
        ' False for a partialized exam (ORD, REG, VOL or PE) and True for any other.
        If ordinario = False Or (ordinario = True And (obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.PROM_PARCIAL Or obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.PARC_ORD)) Then
            ' The first test reads the ordinario parameter, but the second reads the form's
            ' ordinario field, and the offset sumar_indice_examenes shifts the ORD, REG, VOL and
            ' PE values being compared. The function declares no return type, so callers receive
            ' the Boolean as an Object.
            Return True
        ElseIf Me.ordinario = True And (Not (obj_tipo_examen <> Comunes.TIPOSEXAMEN_MEDICINA.ORD + sumar_indice_examenes _
                And obj_tipo_examen <> Comunes.TIPOSEXAMEN_MEDICINA.REG + sumar_indice_examenes _
                And obj_tipo_examen <> Comunes.TIPOSEXAMEN_MEDICINA.VOL + sumar_indice_examenes) _
                Or obj_tipo_examen = (Comunes.TIPOSEXAMEN_MEDICINA.PE + sumar_indice_examenes)) Then
            'muestra el normal o el parcial extraordinario, por lo tanto es ordinario
            Return False
        Else
            ' Reached when the second test fails. For example, with offset 0 and type ORD the
            ' second test matches and False is returned, while a type equal to none of the four
            ' offset values ends up here as partial.
            Return True
        End If
    End Function

    ''' <summary>
    ''' Only ordinario and obj_tipo_examen decide the result. Outside ordinario, only the numbered
    ''' partial button stays visible. In ordinario, the stage picks the button. PROM_PARCIAL leaves
    ''' only b_prom_parcial shown and enabled. PARC_ORD shows the first two buttons with only
    ''' b_parc_ordinario enabled. ORD either shows b_ordinario alone, or all three disabled. Any
    ''' other type leaves the buttons as they were.
    ''' </summary>
    Private Sub Ajustar_Ocultar_Botones(ByVal existe_parcial_ordinario As Boolean _
                                      , ByVal existe_promedio_parcial As Boolean _
                                      , ByVal existe_ordinario As Boolean _
                                      , ByVal existe_parciales As Boolean _
                                      , ByVal inicial As Boolean _
                                      , ByVal obj_tipo_examen As Short)
        If ordinario = False Then
            'P1,P2...
            b_prom_parcial.Visible = True
            ' The button ends up hidden and disabled, whatever its earlier state.
            b_prom_parcial.Enabled = False
            b_prom_parcial.Visible = False
            b_prom_parcial.Refresh()

            b_parc_ordinario.Visible = True
            b_parc_ordinario.Enabled = True
            ' Regresar_Num_Parcial gives the digit, so P3 shows "PARCIAL 3"; a type outside P1 to
            ' P6 leaves just "PARCIAL ".
            b_parc_ordinario.Text = "PARCIAL " & Regresar_Num_Parcial(obj_tipo_examen)
            b_parc_ordinario.Refresh()

            b_ordinario.Visible = False
            b_ordinario.Enabled = False
            b_ordinario.Refresh()

        Else

            'Promedio Parcial
            If obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.PROM_PARCIAL Then

                b_prom_parcial.Visible = True
                b_prom_parcial.Enabled = True
                b_prom_parcial.Refresh()

                b_parc_ordinario.Visible = False
                b_parc_ordinario.Enabled = False
                b_parc_ordinario.Refresh()

                b_ordinario.Visible = False
                b_ordinario.Enabled = False
                b_ordinario.Refresh()

                'Parcial Ordinario
            ElseIf obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.PARC_ORD Then

                b_prom_parcial.Visible = True
                b_prom_parcial.Enabled = False
                b_prom_parcial.Refresh()

                b_parc_ordinario.Visible = True
                b_parc_ordinario.Enabled = True
                b_parc_ordinario.Refresh()

                b_ordinario.Visible = False
                b_ordinario.Enabled = False
                b_ordinario.Refresh()

                'Mantener un orden
            ElseIf obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.ORD Then
                ' In servicio social the ordinary button is the only one shown, so it is moved to
                ' a fixed position instead of keeping its place in the row.
                If bandera_es_servicio_social = True Then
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
                    ' Outside servicio social all three buttons stay visible but disabled, keeping
                    ' their order. Enabling one is left to dtp_fecha_entrega_ValueChanged once
                    ' both dates are checked.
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

    ''' <summary>
    ''' Selects the cell where capture starts in column col_habilitar and focuses the grid. On
    ''' success it sets the caller's iniciar_validacion to True, which the date handler waits for.
    ''' An empty grid instead shows an error, marks salirr as ERROR and closes the form, leaving
    ''' iniciar_validacion untouched.
    ''' </summary>
    Private Sub Ubica_Renglon_Captura(ByVal col_habilitar As COLUMNAS, _
                             ByRef iniciar_validacion As Boolean, _
                             ByRef dgv_datos As DataGridView, _
                             ByRef col_modificando As Short, _
                             ByRef ren_modificando As Short)

        col_modificando = col_habilitar
        ren_modificando = 0
        If dgv_datos.Rows.Count > 0 Then
            ' For these two faculties, the first row whose cell is DBNull or holds anything other
            ' than "SD" after trimming is chosen. For example, with "SD", "SD" and then an empty
            ' cell, row 2 is selected. If every row holds "SD", row 0 is used.
            If facultad = "020" Or facultad = "009" Then
                Dim ren As Short = ren_modificando
                Dim calificacion_valida As Boolean = False
                For contador As Short = 0 To dgv_datos.RowCount - 1
                    If dgv_datos.Rows(ren).Cells(col_habilitar).Value IsNot DBNull.Value Then
                        If dgv_datos.Rows(ren).Cells(col_habilitar).Value.ToString.Trim <> "SD" Then
                            calificacion_valida = True
                            Exit For
                        End If
                    ElseIf dgv_datos.Rows(ren).Cells(col_habilitar).Value Is DBNull.Value Then
                        calificacion_valida = True
                        Exit For
                    End If
                    ' ren advances in step with the loop counter, so after Exit For it holds the
                    ' index of the row that passed.
                    ren = ren + 1
                Next
                If calificacion_valida Then
                    ren_modificando = ren
                Else
                    ren_modificando = 0
                End If
                dgv_datos.Rows(ren_modificando).Cells(col_habilitar).Selected = True

            Else
                ' Other faculties always start on the first row.
                dgv_datos.Rows(ren_modificando).Cells(col_habilitar).Selected = True
            End If
            dgv_datos.Focus()
        Else
            MessageBox.Show("Ocurrió un error no controlado", "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            salirr = Comunes.SALIDA.ERROR
            Me.Close()
            Exit Sub
        End If

        iniciar_validacion = True
        ' The form field is set False and then True in that order, after the ByRef copy has been
        ' set.
        Me.iniciar_validacion = False
        Me.iniciar_validacion = True

    End Sub

    ''' <summary>
    ''' Brings the initial grade list up to date with the grid, one grid row at a time. The list
    ''' comes back unchanged when the grid has no data source or no rows, or when the list is
    ''' Nothing or empty. Each grid row scans the whole list, so the work grows with rows times list
    ''' entries.
    ''' </summary>
    Private Function Modifica_Lista_Inicial(ByVal lista_calificaciones_inicial As ArrayList _
                                          , ByVal dgv_datos As DataGridView _
                                          , ByVal col_actual As Short _
                                          , ByVal es_ordinario As Boolean _
                                          , ByVal facultad As String _
                                          , ByVal existe_parcial_ordinario As Boolean _
                                          , ByVal existe_promedio_parcial As Boolean _
                                          , ByVal existe_ordinario As Boolean) As ArrayList
        If dgv_datos.DataSource IsNot Nothing Then
            If dgv_datos.Rows.Count > 0 Then
                If lista_calificaciones_inicial IsNot Nothing Then
                    If lista_calificaciones_inicial.Count > 0 Then
                        For i As Short = 0 To dgv_datos.RowCount - 1
                            lista_calificaciones_inicial = Actualiza_Lista_Calificaciones_Inicial(dgv_datos.Rows(i), lista_calificaciones_inicial, es_ordinario, facultad, col_actual, existe_parcial_ordinario, existe_promedio_parcial, existe_ordinario)
                        Next
                    End If
                End If
            End If
        End If
        Return lista_calificaciones_inicial
    End Function

    ''' <summary>
    ''' Every list entry whose clave_unica equals the row's clave_unica cell is replaced by a new
    ''' CALXALUMNO built from that row. Fields that are not read stay as "" for grades, "NA" for
    ''' descriptions and 0 for recuperacion.
    ''' </summary>
    Private Function Actualiza_Lista_Calificaciones_Inicial(ByVal obj As DataGridViewRow _
                                                          , ByVal lista As ArrayList _
                                                          , ByVal es_ordinario As Boolean _
                                                          , ByVal facultad As String _
                                                          , ByVal col As Short _
                                                          , ByVal existe_parcial_ordinario As Boolean _
                                                          , ByVal existe_promedio_parcial As Boolean _
                                                          , ByVal existe_ordinario As Boolean) As ArrayList
        Dim obj_calxal As CALXALUMNO = Nothing
        Dim calificacion_ord As String = ""
        Dim descripcion_ord As String = "NA"
        Dim recuperacion As Short = 0
        Dim calificacion_parc As String = ""
        Dim descripcion_parc As String = "NA"
        Dim calificacion_parc2 As String = ""
        Dim descripcion_parc2 As String = "NA"


        Dim i As Short
        For i = 0 To lista.Count - 1
            ' Both sides are compared as Object values, using Visual Basic's late-bound equality.
            If obj.Cells("clave_unica").Value = CType(lista.Item(i), CALXALUMNO).clave_unica Then
                If facultad = "020" Then

                    ' Facultad 020 keeps only one partial grade, two columns to the left of the
                    ' capture column.
                    calificacion_parc = Regresa_Calificacion2(obj, col - 2, descripcion_parc)

                ElseIf facultad = "009" Then
                    'Promedio parcial -ord
                    If existe_promedio_parcial = False Or (existe_promedio_parcial = True And existe_parcial_ordinario = False) Then

                        ' The three grades lie two columns apart, and the capture column's place
                        ' among them depends on the stage. Here col is the first of the three, so
                        ' col = 10 reads columns 10, 12 and 14.
                        calificacion_parc = Regresa_Calificacion2(obj, col, descripcion_parc)
                        calificacion_parc2 = Regresa_Calificacion2(obj, col + 2, descripcion_parc2)
                        calificacion_ord = Regresa_Calificacion2(obj, col + 4, descripcion_ord)

                        'Primer examen parc-ord- fuera del periodo ordinario
                    ElseIf existe_promedio_parcial = True And existe_parcial_ordinario = True And existe_ordinario = False Then

                        ' The capture column is the middle one, so col = 10 reads columns 8, 10
                        ' and 12.
                        calificacion_parc = Regresa_Calificacion2(obj, col - 2, descripcion_parc)
                        calificacion_parc2 = Regresa_Calificacion2(obj, col, descripcion_parc2)
                        calificacion_ord = Regresa_Calificacion2(obj, col + 2, descripcion_ord)
                    Else
                        ' The capture column is the last one, the ordinary grade, so col = 10
                        ' reads columns 6, 8 and 10.
                        calificacion_parc = Regresa_Calificacion2(obj, col - 4, descripcion_parc)
                        calificacion_parc2 = Regresa_Calificacion2(obj, col - 2, descripcion_parc2)
                        calificacion_ord = Regresa_Calificacion2(obj, col, descripcion_ord)

                    End If
                Else
                    ' Other faculties read a single ordinary grade, and Regresa_Calificacion may
                    ' also fill in recuperacion.
                    calificacion_ord = Regresa_Calificacion(obj, col, recuperacion)
                End If
                obj_calxal = New CALXALUMNO(obj.Cells("clave_unica").Value, calificacion_ord, recuperacion, descripcion_ord, calificacion_parc, descripcion_parc, calificacion_parc2, descripcion_parc2)
                ' Removing and inserting at the same index keeps the list's count and order, so
                ' the loop bound and later indexes stay valid.
                lista.RemoveAt(i)
                lista.Insert(i, obj_calxal)
            End If

        Next

        Return lista

    End Function

    ''' <summary>
    ''' In ordinario, the stage is picked from which exams already exist. With nothing yet, or a
    ''' partial average but no partial-ordinary, it is PROM_PARCIAL. With both of those but no
    ''' ordinary, it is PARC_ORD. Anything else gives ORD, for example no partial average but an
    ''' existing ordinary. Outside ordinario, the type passed in is returned unchanged.
    ''' </summary>
    Private Function Actualiza_TipoExamen(ByVal obj_tipo_examen As Comunes.TIPOSEXAMEN_MEDICINA _
                                        , ByVal existe_parcial_ordinario As Boolean _
                                        , ByVal existe_promedio_parcial As Boolean _
                                        , ByVal existe_ordinario As Boolean _
                                        , ByVal ordinario As Boolean) As Comunes.TIPOSEXAMEN_MEDICINA

        'Por defecto muestra los exámenes promedio parcial
        If ordinario = True Then
            If (existe_promedio_parcial = False And existe_ordinario = False) Or _
               (existe_promedio_parcial = True And existe_parcial_ordinario = False) Then
                Return Comunes.TIPOSEXAMEN_MEDICINA.PROM_PARCIAL
            ElseIf (existe_promedio_parcial = True And existe_parcial_ordinario = True And existe_ordinario = False) Then
                Return Comunes.TIPOSEXAMEN_MEDICINA.PARC_ORD
            Else
                Return Comunes.TIPOSEXAMEN_MEDICINA.ORD

            End If
        Else
            Return obj_tipo_examen
        End If

    End Function

    ''' <summary>
    ''' The hover handlers for each button swap its fore and back colours while the pointer moves
    ''' over it and restore them when it leaves; b_ver_parciales uses blue on white.
    ''' </summary>
    Private Sub b_ver_parciales_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles b_ver_parciales.MouseLeave
        b_ver_parciales.ForeColor = Color.Blue
        b_ver_parciales.BackColor = Color.White
    End Sub

    Private Sub b_ver_parciales_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles b_ver_parciales.MouseMove
        b_ver_parciales.ForeColor = Color.White
        b_ver_parciales.BackColor = Color.Blue
    End Sub

    ''' <summary>
    ''' b_salir uses the same swap in red.
    ''' </summary>
    Private Sub b_salir_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles b_salir.MouseLeave
        b_salir.ForeColor = Color.Red
        b_salir.BackColor = Color.White
    End Sub

    Private Sub b_salir_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles b_salir.MouseMove

        b_salir.ForeColor = Color.White
        b_salir.BackColor = Color.Red
    End Sub

    ''' <summary>
    ''' The three capture buttons below use the same blue-on-white swap as b_ver_parciales.
    ''' </summary>
    Private Sub b_prom_parcial_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles b_prom_parcial.MouseLeave

        b_prom_parcial.ForeColor = Color.Blue
        b_prom_parcial.BackColor = Color.White
    End Sub

    Private Sub b_prom_parcial_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles b_prom_parcial.MouseMove

        b_prom_parcial.ForeColor = Color.White
        b_prom_parcial.BackColor = Color.Blue
    End Sub

    Private Sub b_parc_ordinario_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles b_parc_ordinario.MouseLeave

        b_parc_ordinario.ForeColor = Color.Blue
        b_parc_ordinario.BackColor = Color.White
    End Sub

    Private Sub b_parc_ordinario_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles b_parc_ordinario.MouseMove

        b_parc_ordinario.ForeColor = Color.White
        b_parc_ordinario.BackColor = Color.Blue
    End Sub

    Private Sub b_ordinario_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles b_ordinario.MouseLeave

        b_ordinario.ForeColor = Color.Blue
        b_ordinario.BackColor = Color.White
    End Sub

    Private Sub b_ordinario_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles b_ordinario.MouseMove

        b_ordinario.ForeColor = Color.White
        b_ordinario.BackColor = Color.Blue
    End Sub

    ''' <summary>
    ''' Appends one message as a new line, with no leading line break when the box is empty, and
    ''' returns the same TextBox so calls can be chained.
    ''' </summary>
    Private Function Inserta_Error_Calificaciones(ByVal tb_errores As TextBox, ByVal cadena As String) As TextBox

        If tb_errores.Text = "" Then tb_errores.Text = cadena Else tb_errores.Text = tb_errores.Text & vbNewLine & cadena
        Return tb_errores

    End Function

    ''' <summary>
    ''' Maps P1 to P6 to their digits; every other type gives an empty string, which callers append
    ''' as is.
    ''' </summary>
    Private Function Regresar_Num_Parcial(obj_tipo_examen As Comunes.TIPOSEXAMEN_MEDICINA) As String
        Select Case obj_tipo_examen
            Case Comunes.TIPOSEXAMEN_MEDICINA.P1
                Return "1"
            Case Comunes.TIPOSEXAMEN_MEDICINA.P2
                Return "2"
            Case Comunes.TIPOSEXAMEN_MEDICINA.P3
                Return "3"
            Case Comunes.TIPOSEXAMEN_MEDICINA.P4
                Return "4"
            Case Comunes.TIPOSEXAMEN_MEDICINA.P5
                Return "5"
            Case Comunes.TIPOSEXAMEN_MEDICINA.P6
                Return "6"
            Case Else
                Return ""
        End Select

    End Function

    ''' <summary>
    ''' Checking the box shows the acta number field, enables b_prom_parcial and moves focus there.
    ''' Unchecking hides the field but leaves b_prom_parcial enabled.
    ''' </summary>
    Private Sub chb_no_acta_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chb_no_acta.CheckedChanged
        If CType(sender, CheckBox).CheckState = CheckState.Checked Then
            CType(sender, CheckBox).ForeColor = Color.Blue
            tb_no_acta.Visible = True
            b_prom_parcial.Enabled = True
            lab_no_acta.ForeColor = Color.Blue
            tb_no_acta.Focus()
        Else
            CType(sender, CheckBox).ForeColor = Color.Black
            tb_no_acta.Visible = False
            lab_no_acta.ForeColor = Color.Black
            Try
                ' Selection returns to the current capture cell. An exception from this, for
                ' example when the stored row or column does not address an existing cell, is
                ' ignored.
                dgv_datos.Rows(ren_modificando).Cells(col_modificando).Selected = True
                dgv_datos.Focus()
            Catch ex As Exception


            End Try
        End If

    End Sub

    ''' <summary>
    ''' Colours the label blue when the picker's check box is ticked and black when it is not. Mouse
    ''' capture changes when the user clicks the picker, which is where the box gets toggled.
    ''' </summary>
    Private Sub dtp_fecha_aplicacion_MouseCaptureChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtp_fecha_aplicacion.MouseCaptureChanged
        If CType(sender, DateTimePicker).Checked = True Then
            lab_fecha_aplicacion.ForeColor = Color.Blue
            lab_fecha_aplicacion.Refresh()
        Else
            lab_fecha_aplicacion.ForeColor = Color.Black
            lab_fecha_aplicacion.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Enables the current stage's capture button only when both the application and delivery dates
    ''' are ticked. Unticking the delivery date disables it, whatever the application date shows.
    ''' Until iniciar_validacion is True, value changes, including ones set from code, are ignored.
    ''' </summary>
    Private Sub dtp_fecha_entrega_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtp_fecha_entrega.ValueChanged
        If iniciar_validacion = True Then
            If CType(sender, DateTimePicker).Checked = True Then

                If dtp_fecha_aplicacion.Checked = True Then
                    If obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.PROM_PARCIAL Then
                        b_prom_parcial.Enabled = True
                        b_prom_parcial.Refresh()
                    ElseIf obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.PARC_ORD Then
                        b_parc_ordinario.Enabled = True
                        b_parc_ordinario.Refresh()
                    ElseIf obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.ORD Then
                        b_ordinario.Enabled = True
                        b_ordinario.Refresh()
                    End If
                End If
                lab_fecha_entrega.ForeColor = Color.Blue
            Else

                If obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.PROM_PARCIAL Then
                    b_prom_parcial.Enabled = False
                    b_prom_parcial.Refresh()
                ElseIf obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.PARC_ORD Then
                    b_parc_ordinario.Enabled = False
                    b_parc_ordinario.Refresh()
                ElseIf obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.ORD Then
                    b_ordinario.Enabled = False
                    b_ordinario.Refresh()
                End If
                lab_fecha_entrega.ForeColor = Color.Black
            End If
        End If
    End Sub

    Private Sub dtp_fecha_entrega_MouseCaptureChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtp_fecha_entrega.MouseCaptureChanged
        If CType(sender, DateTimePicker).Checked = True Then
            lab_fecha_entrega.ForeColor = Color.Blue
            lab_fecha_entrega.Refresh()
        Else
            lab_fecha_entrega.ForeColor = Color.Black
            lab_fecha_entrega.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Only the three ordinario stages are handled; other types leave every ByRef output alone. The
    ''' stages are checked in order: partial average, then partial-ordinary, then ordinary. Each
    ''' published stage points indice_tabla_local at its own table, so the last published one wins.
    ''' For example, if only the first two are published, indice_tabla_local is FECHAS_P and
    ''' indice_tabla_ordinario is FECHAS_ORD.
    ''' </summary>
    Private Sub Regresa_IndiceTablaFechaxTipoExamen(ByVal obj_tipo_examen As Comunes.TIPOSEXAMEN_MEDICINA, _
                                                    ByVal DS_Datos As DataSet, _
                                                    ByRef publicada_tmp As Boolean, _
                                                    ByVal ordinario As Boolean, _
                                                    ByRef publicada_promedio_parcial As Boolean, _
                                                    ByRef indice_tabla_promedio_parcial As Comunes.TABLAS, _
                                                    ByRef indice_tabla_local As Comunes.TABLAS, _
                                                    ByRef publicada_parcial_ordinario As Boolean, _
                                                    ByRef indice_tabla_parcial_ordinario As Comunes.TABLAS, _
                                                    ByRef publicada As Boolean, _
                                                    ByRef indice_tabla_ordinario As Comunes.TABLAS)
        If obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.PROM_PARCIAL Or obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.PARC_ORD Or obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.ORD Then
            ' publicada_tmp is reused by all three checks. Each publicada flag is copied from it
            ' only when its check succeeds, so a failing check leaves that flag as the caller
            ' passed it.
            If Esta_Examen_Publicado_Parciales(DS_Datos, Comunes.TIPOSEXAMEN_MEDICINA.PROM_PARCIAL, publicada_tmp, ordinario) Then
                publicada_promedio_parcial = publicada_tmp
                indice_tabla_promedio_parcial = Comunes.TABLAS.FECHAS_P
                indice_tabla_local = indice_tabla_promedio_parcial
            Else
                indice_tabla_promedio_parcial = Comunes.TABLAS.FECHAS_ORD
            End If

            If Esta_Examen_Publicado_Parciales(DS_Datos, Comunes.TIPOSEXAMEN_MEDICINA.PARC_ORD, publicada_tmp, ordinario) Then
                publicada_parcial_ordinario = publicada_tmp
                indice_tabla_parcial_ordinario = Comunes.TABLAS.FECHAS_P
                indice_tabla_local = indice_tabla_parcial_ordinario
            Else
                indice_tabla_parcial_ordinario = Comunes.TABLAS.FECHAS_ORD
            End If

            If Esta_Examen_Publicado(DS_Datos, Comunes.TIPOSEXAMEN_MEDICINA.ORD, publicada_tmp, ordinario) Then
                publicada = publicada_tmp
                indice_tabla_ordinario = Comunes.TABLAS.FECHAS_REQ
                indice_tabla_local = indice_tabla_ordinario
            Else
                indice_tabla_ordinario = Comunes.TABLAS.FECHAS_ORD
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the stored acta number and ticks the box only when numero_acta is present and not
    ''' blank. A blank value leaves the controls unchanged rather than clearing them. Ticking a
    ''' CheckBox raises its CheckedChanged event.
    ''' </summary>
    Private Sub Regresa_No_Acta(ByRef no_acta As String, ByVal row As DataRow, ByRef chb_no_acta As CheckBox, ByRef tb_no_acta As TextBox)
        If row("numero_acta") IsNot Nothing Then
            If row("numero_acta") IsNot DBNull.Value Then
                If Not row("numero_acta").ToString.Trim = "" Then
                    tb_no_acta.Text = row("numero_acta")
                    tb_no_acta.Visible = True
                    chb_no_acta.Checked = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' ORD and PARC_ORD fall back to PROM_PARCIAL, REG becomes SERV, and every other type is
    ''' returned unchanged.
    ''' </summary>
    Private Function Ajustar_Obj_Tipo_Examen_inicial(ByVal obj_tipo_examen As Comunes.TIPOSEXAMEN_MEDICINA) As Comunes.TIPOSEXAMEN_MEDICINA
        If obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.ORD Or obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.PARC_ORD Then
            obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.PROM_PARCIAL
        ElseIf obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.REG Then

            obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.SERV

        End If
        Return obj_tipo_examen
    End Function

    ''' <summary>
    ''' Asks the shared routine for the application and delivery dates of the chosen date table,
    ''' passing along the form's group, cycle, period, plan, career and teacher keys and the
    ''' configured connection. It may also fill no_acta_ord. A lookup error shows a message and
    ''' closes the form.
    ''' </summary>
    Private Sub Asigna_Fechas(ByVal indice_tabla_local As Short, _
                       ByVal DT_FECHAS As DataTable, _
                       ByVal clave_materia As String, _
                       ByVal obj_tipo_examen As Comunes.TIPOSEXAMEN_MEDICINA, _
                       ByVal ordinario As Boolean, _
                       ByVal publicada As Boolean, _
                       ByRef dtp_fecha_aplicacion As DateTimePicker, _
                       ByRef dtp_fecha_entrega As DateTimePicker, _
                       ByRef lab_fecha_aplicacion As Label, _
                       ByRef lab_fecha_entrega As Label, _
                       ByVal mes As Short, _
                        ByRef no_acta_ord As String)

        Dim str_fecha_aplicacion As String = ""
        Dim str_fecha_entrega As String = ""
        Dim mensaje As String = ""
        Dim error_busqueda As Boolean = False

        OBJ_COMUNES_CALIF.Regresa_FechaxIndice_tabla(indice_tabla_local _
                                                     , DT_FECHAS _
                                                     , clave_materia _
                                                     , obj_tipo_examen _
                                                     , ordinario _
                                                     , publicada _
                                                     , str_fecha_aplicacion _
                                                     , str_fecha_entrega _
                                                     , mes _
                                                     , clave_grupo _
                                                     , My.Settings.conexion _
                                                     , clave_ciclo_escolar _
                                                     , periodo _
                                                     , plan _
                                                     , carrera _
                                                     , rpe_profesor _
                                                     , no_acta_ord _
                                                     , mensaje _
                                                     , error_busqueda _
                                                     , salirr)
        If error_busqueda Then
            MessageBox.Show("Ocurrió un error al cargar las fechas." + vbNewLine + "La aplicación será cerrada.", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Close()
        Else
            ' An empty date string leaves that picker as it was. A non-empty one is converted with
            ' CType, which follows the current culture's date format and throws if the text is not
            ' a date.
            If str_fecha_aplicacion <> "" Then

                dtp_fecha_aplicacion.Value = CType(str_fecha_aplicacion, Date)
                dtp_fecha_aplicacion.Checked = True
                lab_fecha_aplicacion.ForeColor = Color.Blue
            End If
            If str_fecha_entrega <> "" Then
                dtp_fecha_entrega.Value = CType(str_fecha_entrega, Date)
                dtp_fecha_entrega.Checked = True
                lab_fecha_entrega.ForeColor = Color.Blue
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds an empty table with one set of columns per partial count and binds it to the grid.
    ''' The data source is cleared first, so the new table replaces the old binding. The grid's
    ''' columns are then set up, and the bound table is returned so LLena_DT_datagrid can fill it.
    ''' </summary>
    Private Function Crea_DataGridView(ByRef dgv_datos As DataGridView, ByVal parcialesxmateria As Short) As DataTable

        Dim DT_datagrid As DataTable = Crea_Columnas_DataTablexCodigo(parcialesxmateria)
        dgv_datos.DataSource = Nothing
        dgv_datos.DataSource = DT_datagrid
        dgv_datos = Prepara_Columnas_DataGridView(dgv_datos, parcialesxmateria)
        Return DT_datagrid
    End Function


    ''' <summary>
    ''' Adds one table row for each row of the dataset's first table. The helper fills the ByRef
    ''' existence flags, the acta values and existen_calificaciones as it goes. Me.parcialesxmateria
    ''' is passed through, not the num_examenes parameter.
    ''' </summary>
    Private Function LLena_DT_datagrid _
                                (ByVal DT_datagrid As DataTable _
                                , ByVal ds_datos As DataSet _
                                , ByVal obj_tipo_examen As Comunes.TIPOSEXAMEN_MEDICINA _
                                , ByRef existen_calificaciones As Boolean _
                                , ByRef no_acta_ord As String _
                                , ByRef fecha_acta_ord As String _
                                , ByVal facultad As String _
                                , ByVal num_examenes As Short _
                                , ByVal ordinario As Boolean _
                                , ByRef existe_parcial_ordinario As Boolean _
                                , ByRef existe_promedio_parcial As Boolean _
                                , ByRef existe_ordinario As Boolean _
                                , ByRef existe_parciales As Boolean _
                                , ByRef existe_parcial_extraordinario As Boolean _
                                , ByRef dgv_datos As DataGridView) As DataTable
        If ds_datos.Tables(0) IsNot Nothing Then
            If ds_datos.Tables(0).Rows.Count > 0 Then
                For i As Short = 0 To ds_datos.Tables(0).Rows.Count - 1

                    DT_datagrid = Inserta_Renglones_DataTablexCodigo(ds_datos.Tables(0).Rows(i) _
                                                                     , DT_datagrid _
                                                                     , i _
                                                                     , ds_datos _
                                                                     , obj_tipo_examen _
                                                                     , existen_calificaciones _
                                                                     , no_acta_ord _
                                                                     , fecha_acta_ord _
                                                                     , facultad _
                                                                     , Me.parcialesxmateria _
                                                                     , ordinario _
                                                                     , existe_parcial_ordinario _
                                                                     , existe_promedio_parcial _
                                                                     , existe_ordinario _
                                                                     , existe_parciales _
                                                                     , existe_parcial_extraordinario)
                    ' Grid row i exists only because the grid is bound to the table that just
                    ' received row i. Even indexes are tinted, so rows 0, 2 and 4 get LightCyan.
                    If i Mod 2 = 0 Then
                        dgv_datos.Rows(i).DefaultCellStyle.BackColor = Color.LightCyan
                    End If
                Next
            End If
        End If

        Return DT_datagrid
    End Function

    ''' <summary>
    ''' Returns True when grades already exist. Otherwise it returns the result of looking for
    ''' unpublished grades in the dataset's third table, using the form's facultad field. That table
    ''' is touched only when existen_calificaciones is False. No return type is declared, so the
    ''' Boolean comes back as an Object.
    ''' </summary>
    Private Function Estan_Pendientes_Publicar(ByVal existen_calificaciones As Boolean, _
                             ByVal ds_datos As DataSet, _
                             ByVal obj_tipo_examen As Comunes.TIPOSEXAMEN_MEDICINA, _
                             ByVal ordinario As Boolean)
        If existen_calificaciones = False Then
            If BuscaCalificacionesNoPublicadas(ds_datos.Tables(2), obj_tipo_examen, facultad, ordinario) = False Then
                Return False
            End If
        End If
        Return True
    End Function

    Private Function Finaliza_Configuracion_DataGridView(ByVal DT_datagrid As DataTable, _
                               ByVal dgv_datos As DataGridView) As DataGridView
        ' After sorting and colouring, the selection is cleared so that no cell looks chosen until
        ' Ubica_Renglon_Captura selects the starting cell. EditOnEnter puts a cell into edit mode
        ' as soon as it becomes current.
        dgv_datos = Ordenar_ColorearRenglon(DT_datagrid, dgv_datos, Color.LightCyan, False)
        dgv_datos.Refresh()
        dgv_datos.ClearSelection()
        dgv_datos.EditMode = DataGridViewEditMode.EditOnEnter

        Return dgv_datos
    End Function

    ''' <summary>
    ''' Runs only when mostrar_dialogo is True and the form is not in ordinario. It asks for the
    ''' number of classes taught, disposes the dialog, and copies the count into no_clases_p1 as
    ''' well. In every other case both counts keep the values the caller passed.
    ''' </summary>
    Private Sub Mostrar_Dialogo_NoClases(ByVal mostrar_dialogo As Boolean, _
                                         ByVal ordinario As Boolean, _
                                         ByVal obj_tipo_examen As Comunes.TIPOSEXAMEN_MEDICINA, _
                                         ByRef iniciar_validacion As Boolean, _
                                         ByRef no_clases_impartidas As Short, _
                                         ByRef no_clases_p1 As Short)

        If mostrar_dialogo Then
            If ordinario = False Then
                Dim fm_clases_imp As FClasesImpartidas = New FClasesImpartidas(obj_tipo_examen)
                no_clases_impartidas = fm_clases_imp.Carga_Dialogo(iniciar_validacion)
                If fm_clases_imp IsNot Nothing Then
                    fm_clases_imp.Dispose()
                    fm_clases_imp = Nothing
                End If
                no_clases_p1 = no_clases_impartidas
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same hover colour swap as the other buttons, in orange.
    ''' </summary>
    Private Sub b_corregir_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles b_corregir.MouseLeave
        b_corregir.ForeColor = Color.Orange
        b_corregir.BackColor = Color.White

    End Sub

    Private Sub b_corregir_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles b_corregir.MouseMove
        b_corregir.ForeColor = Color.White
        b_corregir.BackColor = Color.Orange
    End Sub
End Class
