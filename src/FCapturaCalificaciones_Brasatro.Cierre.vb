' Controls whether the grade-capture form may close, based on the program state and the exit flag
' salirr. In the CAPTURA state, a close attempt while the flag is S_DECIDIENDO is cancelled once
' and the flag moves to S_PREGUNTANDO, so the next attempt shows a confirmation. Outside CAPTURA,
' leaving before the correction is finished shows a warning prompt. Confirming writes an entry to
' the enrollment log and closes, while declining sets the flag to S_DECIDIENDO.
Imports ComunesCalif.Comunes
Imports ComunesCalif.Comunes.COMBO
Imports ComunesCalif.Comunes.TEXTO
Imports ComunesCalif.Comunes.ESTADO_PROGRAMA
Imports ComunesCalif.Comunes.SALIDA
Imports ComunesCalif.Comunes.CASOS_PONDERACION
Imports Valida_Datos_Calificaciones

Partial Public Class FCapturaCalificaciones_Brasatro
    Inherits System.Windows.Forms.Form

#Region "Variables"

#End Region

    Private Sub FCapturaCalificaciones_Medicina_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The CAPTURA state takes the confirm-on-exit path; any other state uses the
        ' unfinished-correction checks in the Else branch.
        If Me.obj_estado_programa = ESTADO_PROGRAMA.CAPTURA Then
            ' A finished save lets the form close with no prompt; salirr values not matched in
            ' this chain also close without asking.
            If Me.salirr = SALIDA.S_FINALIZO_GUARDADO Then
            ElseIf Me.salirr = SALIDA.S_DECIDIENDO Then
                ' The first close attempt is cancelled and the flag advanced, so only a second
                ' attempt reaches the Yes/No confirmation below.
                Me.salirr = SALIDA.S_PREGUNTANDO
                e.Cancel = True
            ElseIf Me.salirr = SALIDA.S_PREGUNTANDO Then
                If MessageBox.Show(" Está seguro que desea SALIR ?", "PREGUNTA", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.No Then
                    e.Cancel = True
                End If
            End If
        Else
            ' S_DECIDIENDO closes without a prompt, the same as a finished save.
            If (Me.salirr <> SALIDA.S_FINALIZO_GUARDADO) AndAlso (Me.salirr <> SALIDA.S_DECIDIENDO) Then

                If MessageBox.Show("No a terminado el proceso de CORRECCIÓN.Es necesario que terminarlo completamente." + vbCrLf + vbCrLf + _
                                   "Las calificaciones podrian quedar inconsistentes." + vbCrLf + vbCrLf + _
                                   "¿ aún asi desea salir ?", "PREGUNTA", MessageBoxButtons.YesNo, MessageBoxIcon.Error) = Windows.Forms.DialogResult.No Then

                    ' Declining sets the flag to S_DECIDIENDO, which the ElseIf below then cancels
                    ' on each later close attempt.
                    Me.salirr = SALIDA.S_DECIDIENDO

                    e.Cancel = True
                Else
                    'Registro del LOG PARA INSCRIPCIONES
                    Compartida.InsertaLogInscripciones_BD(Me.clave_ciclo_escolar, _
                                                Me.periodo, _
                                          My.Settings.conexion.ToString(), _
                                          "Salio sin haber terminado la corrección de calificaciones, para: " + _
                                           Regresa_Cadena_Caso_Ponderacion(Me.obj_caso_ponderacion) + " y el rpe: " + Me.rpe_profesor, _
                                           Me.plan, _
                                           Me.carrera, _
                                           Me.captura_calificacion, _
                                           Me.clave_grupo, _
                                           Me.clave_materia, _
                                           0)
                End If
            ElseIf Me.salirr = SALIDA.S_DECIDIENDO Then
                ' Every close attempt in this state is cancelled silently, with no prompt, until
                ' other code changes salirr.
                e.Cancel = True
            End If
        End If



    End Sub

#Region "Designer"


#End Region

End Class
