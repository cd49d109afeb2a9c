' Decides whether the form may close, based on the program state and the salirr flag. In capture
' mode the flag either lets the close through, blocks it once, or asks the user to confirm; in any
' other state a warning is shown, and leaving anyway is logged.
Partial Class FCapturaCalificaciones_Cybefen
    Inherits System.Windows.Forms.Form

    Private Sub FCapturaCalificaciones_Medicina_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If obj_estado_programa = ComunesCalif.Comunes.ESTADO_PROGRAMA.CAPTURA Then
            If salirr = ComunesCalif.Comunes.SALIDA.SI Then
            ElseIf salirr = ComunesCalif.Comunes.SALIDA.NO Then
                ' A NO value cancels only this attempt and resets the flag, so the next attempt
                ' shows the prompt.
                salirr = ComunesCalif.Comunes.SALIDA.PREGUNTAR
                e.Cancel = True
            ElseIf salirr = ComunesCalif.Comunes.SALIDA.PREGUNTAR Then
                If MessageBox.Show(" Está seguro que desea SALIR ?", "PREGUNTA", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.No Then
                    e.Cancel = True
                End If
            End If
        Else
            ' Outside capture, any value other than SI or NO triggers the warning.
            If salirr <> ComunesCalif.Comunes.SALIDA.SI AndAlso salirr <> ComunesCalif.Comunes.SALIDA.NO Then
                If MessageBox.Show("No a terminado el proceso de CORRECCIÓN.Es necesario que terminarlo completamente." & vbCrLf & vbCrLf & "Las calificaciones podrian quedar inconsistentes." & vbCrLf & vbCrLf & "¿ aún asi desea salir ?", "PREGUNTA", MessageBoxButtons.YesNo, MessageBoxIcon.Hand) = DialogResult.No Then
                    ' Storing NO makes later close attempts in this state cancel silently through
                    ' the branch below.
                    salirr = ComunesCalif.Comunes.SALIDA.NO
                    e.Cancel = True
                Else
                    ' The log entry records the ponderation case, the rpe, the group and the
                    ' subject before the form closes.
                    Compartida.InsertaLogInscripciones_BD(clave_ciclo_escolar, periodo, My.Settings.conexion.ToString(), "Salio sin haber terminado la corrección de calificaciones, para: " & Regresa_Cadena_Caso_Ponderacion(obj_caso_ponderacion) & " y el rpe: " & rpe_profesor, plan, carrera, captura_calificacion, clave_grupo, clave_materia, 0)
                End If
            ElseIf salirr = ComunesCalif.Comunes.SALIDA.NO Then
                e.Cancel = True
            End If
        End If
    End Sub
End Class
