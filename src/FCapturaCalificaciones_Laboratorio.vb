Imports ComunesCalif

Partial Public Class FCapturaCalificaciones_Laboratorio
    Inherits System.Windows.Forms.Form

    '''''''''''''''''''''PARA REVISAR SI SE QUIERE SALIR DEL PROGRAMA CERRANDO LA FORMA


    Private Sub FCapturaCalificaciones_Laboratorio_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Value 1 lets the form close with no question asked.
        If salirr = 1 Then


        ElseIf salirr = 0 Then
            ' The first close request is cancelled once, and every later one goes to the
            ' confirmation branch.
            salirr = 2
            e.Cancel = True


        ElseIf salirr = 2 Then

            ' Answering No keeps the form open and leaves the value at 2, so the next close asks
            ' again. Yes lets the close go ahead.
            If MessageBox.Show(" Está seguro que desea SALIR ?", "PREGUNTA", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.No Then
                e.Cancel = True

            Else

            End If
        End If
    End Sub

End Class
