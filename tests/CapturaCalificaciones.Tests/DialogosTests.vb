''' <summary>The answers of the dialogs that the capture screens open.</summary>
Module DialogosTests

    ''' <summary>
    ''' Builds the dialog for the given case, queues the action against it, and returns what its
    ''' show method gives back. The action is queued before that call because the call returns only
    ''' after the dialog has closed.
    ''' </summary>
    Private Function Corregir(ByVal caso As Short, ByVal accion As Action(Of FCorregir)) As Short
        Dim dlg As New FCorregir(caso)
        Hacer(Sub(f) accion(CType(f, FCorregir)))
        Return dlg.Mostrar_Dlg_FCorregir()
    End Function

    ''' <summary>
    ''' On accept, the result is the case's own value: 9 for the partial-average case and 10 for the
    ''' ordinary-exam case, the same numbers the capture tests use as clave_tipo_examen. Cancel and
    ''' a bare Close both give 0.
    ''' </summary>
    Public Sub FCorregir_da_9_10_o_0_segun_el_caso()
        Igual(9S, Corregir(FCorregir.PONDERACION.PROM_PARC, Sub(f) f.b_aceptar.PerformClick()), "promedio de parciales")
        Igual(10S, Corregir(FCorregir.PONDERACION.EXAMEN_ORD, Sub(f) f.b_aceptar.PerformClick()), "examen ordinario")
        Igual(0S, Corregir(FCorregir.PONDERACION.EXAMEN_ORD, Sub(f) f.b_cancelar.PerformClick()), "cancelar")
        Igual(0S, Corregir(FCorregir.PONDERACION.PROM_PARC, Sub(f) f.Close()), "cerrar sin botón")
    End Sub

    Public Sub FCorregir_caso_a_elegir_pide_una_opcion_y_da_la_elegida()
        ' With both boxes checked the result is 10, so the box checked last decides, whatever the
        ' case passed in.
        Igual(10S, Corregir(FCorregir.PONDERACION.CAPTURAR_PROM, Sub(f)
                                                                    f.chb_promedio_parcial.CheckState = CheckState.Checked
                                                                    f.chb_examen_ordinario.CheckState = CheckState.Checked
                                                                    f.b_aceptar.PerformClick()
                                                                End Sub), "la última casilla marcada")
        ' Cleared so that the check at the end sees only the warnings raised by the second call.
        Mensajes.Clear()
        ' Accepting with no box checked raises a warning, which is answered OK. The dialog stays
        ' open, and the queued step then checks the partial-average box and accepts, giving 9.
        Igual(9S, Corregir(FCorregir.PONDERACION.CAPTURAR_PROM, Sub(f)
                                                                   Responder(DialogResult.OK, f)
                                                                   Hacer(Sub(g)
                                                                             f.chb_promedio_parcial.CheckState = CheckState.Checked
                                                                             f.b_aceptar.PerformClick()
                                                                         End Sub)
                                                                   f.b_aceptar.PerformClick()
                                                               End Sub), "tras el aviso")
        Cierto(Mensajes.Any(Function(m) m.Contains("seleccione una opcion")), "avisa que falta elegir")
    End Sub

    Public Sub FPregunta_da_la_opcion_elegida_o_cancelar()
        Dim dlg As New FPregunta()
        Hacer(Sub(f)
                  dlg.chbEliminar.CheckState = CheckState.Checked
                  dlg.b_aceptar.PerformClick()
              End Sub)
        ' Checking chbEliminar and accepting gives ELIMINAR_CAPTURAR, compared as a Short because
        ' that is what the show method returns.
        Igual(CShort(Compartida.OPCION_CALIFICACION_NO_PUBLICADA.ELIMINAR_CAPTURAR), dlg.Mostrar_Dlg_FPreguntar())
        dlg = New FPregunta()
        ' Closing the dialog without pressing any button also gives CANCELAR.
        Hacer(Sub(f) dlg.Close())
        Igual(CShort(Compartida.OPCION_CALIFICACION_NO_PUBLICADA.CANCELAR), dlg.Mostrar_Dlg_FPreguntar(), "cerrar es cancelar")
    End Sub

    Public Sub FpreguntaOrdinario_da_guardar_borrar_o_cancelar()
        Dim dlg As New FpreguntaOrdinario()
        Hacer(Sub(f)
                  dlg.chb_guardar.CheckState = CheckState.Checked
                  dlg.b_aceptar.PerformClick()
              End Sub)
        Igual(CShort(FpreguntaOrdinario.EDO.GUARDAR), dlg.Carga_Dialogo())
        dlg = New FpreguntaOrdinario()
        Hacer(Sub(f) dlg.b_cancelar.PerformClick())
        Igual(CShort(FpreguntaOrdinario.EDO.CANCELAR), dlg.Carga_Dialogo())
    End Sub

    Public Sub Errores_lista_una_linea_por_error()
        Dim dlg As New Errores(New ArrayList From {"Falta la fecha", "Falta el acta"})
        ' Each entry of the list becomes one line, joined by CR LF with no line break after the
        ' last.
        Igual("Falta la fecha" & vbCrLf & "Falta el acta", dlg.tbErrores.Text)
    End Sub

End Module
