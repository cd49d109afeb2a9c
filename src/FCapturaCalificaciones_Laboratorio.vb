Imports ComunesCalif

Partial Public Class FCapturaCalificaciones_Laboratorio
    Inherits System.Windows.Forms.Form

    '''''''''''''''''''''PARA REVISAR SI SE QUIERE SALIR DEL PROGRAMA CERRANDO LA FORMA


    Private Sub FCapturaCalificaciones_Laboratorio_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' CerrarForma lets the form close with no question asked.
        If salirr = SALIDA.CerrarForma Then


        ElseIf salirr = SALIDA.NO_SALIR Then
            ' The first close request is cancelled once, and every later one goes to the
            ' confirmation branch.
            salirr = SALIDA.PREGUNTAR
            e.Cancel = True


        ElseIf salirr = SALIDA.PREGUNTAR Then

            ' Answering No keeps the form open and leaves it at PREGUNTAR, so the next close asks
            ' again. Yes lets the close go ahead.
            If MessageBox.Show(" Está seguro que desea SALIR ?", "PREGUNTA", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.No Then
                e.Cancel = True

            Else

            End If
        End If
    End Sub

End Class
