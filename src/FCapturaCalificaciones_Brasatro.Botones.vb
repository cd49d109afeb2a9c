Partial Public Class FCapturaCalificaciones_Brasatro
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Ends the capture: the grid becomes read-only and validation stops (0, when the key handler
    ''' reports a condition); after a save (1) the stage buttons, dates and classes are locked too.
    ''' </summary>
    Private Sub Deshabilita_Controles(ByVal opcion As Short)
        ' Validation is switched off first, so the key handler stops validating before the grid
        ' turns read-only.
        Me.iniciar_validacion = False
        Me.dgv_datos.ReadOnly = True
        If opcion = 1 Then
            Me.gb_guardar.Enabled = False
            Me.gb_ordinario.Enabled = False
            Me.gb_no_clases.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' All three stage buttons share this handler, and sender is never read, so each click takes
    ''' the same path to the save.
    ''' </summary>
    Private Sub b_guardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_prom_parcial.Click, b_parc_ordinario.Click, b_ordinario.Click
        Dim ocurrio_error As Boolean = False
        Dim hayCalificaciones As Boolean = False
        ' These flags are passed ByRef to Codigo_b_guardar, but their values are not used after it
        ' returns.
        Dim calificaciones_promedio_parcial As Boolean = False
        ' The weighted ordinario is the average of the partial average and the ordinary exam.
        If Me.ordinario AndAlso Me.obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.ORD Then
            Dim inserto As Comunes.INSERTO_PONDERACION
            Dim regreso As Boolean = False
            ' A non-empty message is only shown; the grid is still rebuilt on the next line.
            Dim mensaje As String = Calcular_Promedio_Parcial_o_Parcial_Ordinario_MEDICINA(Me.ds_datos.Tables(1), Me.ds_datos.Tables(0), Me.parcialesxmateria, Me.ordinario, Me.facultad, Me.obj_tipo_examen, False, False, True, Me.col_modificando, True, Me.lPonderaciones_Grupos_Anteriores, Me.DS_CalificacionesAlumnos)
            If mensaje <> "" Then MessageBox.Show(mensaje, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' The returned grid replaces dgv_datos before saving, so Codigo_b_guardar reads the
            ' weighted values.
            Me.dgv_datos = Inserta_lPonderacion_DataGridCYBEFEN(Me.DS_CalificacionesAlumnos, Me.dgv_datos, Me.col_modificando, True, True, False, inserto, regreso, Me.ds_datos, Me.clave_materia)
        End If
        ' Codigo_b_guardar asks for confirmation, commits the pending edit and saves. It then
        ' calls Deshabilita_Controles with 1 or 0, depending on deshabilitar after the save. The
        ' delivery date is passed both as the delivery date and as the acta capture date.
        Codigo_b_guardar(Me.dgv_datos, Me.obj_tipo_examen, Me.clave_ciclo_escolar, Me.periodo, Me.clave_materia, Me.clave_grupo, Me.rpe_profesor, Me.captura_calificacion, Me.lab_guardando, Me.modifico, Me.DT_Inscripciones, Me.DT_Faltas, Me.ordinario, calificaciones_promedio_parcial, Me.dtp_fecha_entrega.Value.ToString(), Me.chb_no_acta, Me.tb_no_acta, Me.dtp_fecha_entrega.Value.ToString(), hayCalificaciones, Me.lPonderaciones_Grupos_Anteriores, Me.DS_CalificacionesAlumnos, ocurrio_error, Me.dtp_fecha_aplicacion.Value.ToString())
    End Sub

    Private Sub b_salir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_salir.Click
        ' salirr is passed ByRef, so a confirmed exit sets the field to SALIR before Close and the
        ' closing check lets the form close.
        Codigo_b_salir(sender, Me.salirr, Me.modifico)
    End Sub

    Private Sub b_cancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_cancelar.Click
        ' The current column and row go along so Generales.Codigo_b_cancelar knows which cell was
        ' under capture.
        Codigo_b_cancelar(Me.dgv_datos, Me.obj_tipo_examen, Me.clave_ciclo_escolar, Me.periodo, Me.clave_materia, Me.clave_grupo, Me.rpe_profesor, Me.captura_calificacion, Me.tb_no_acta.Text, Me.dtp_fecha_aplicacion.Value.ToString(), Me.col_modificando, Me.ren_modificando, Me.lab_guardando, Me.modifico, Me.no_clases_impartidas)
    End Sub

End Class
