''' <summary>
''' Runs a modal dialog in which the user picks one of two mutually exclusive checkbox options, and
''' returns that choice as a Short. Mostrar_Dlg_FPreguntar opens the form with ShowDialog. The
''' checkbox handlers keep obj_opcion_calificacion matched to whichever box is checked and clear the
''' other box. Accept closes the form only when an option is held, and Cancel or any other close
''' leaves CANCELAR. The two exit flags let the FormClosed handler tell a button exit from a window
''' close.
''' </summary>
Public Class FPregunta

    ''' <summary>
    ''' Holds the current choice. Load resets it to NADA, and Mostrar_Dlg_FPreguntar returns it
    ''' after the dialog closes.
    ''' </summary>
    Private obj_opcion_calificacion As Compartida.OPCION_CALIFICACION_NO_PUBLICADA
    ''' <summary>
    ''' Set by the Cancel and Accept buttons so that FormClosed can tell those exits apart from
    ''' closing the window another way.
    ''' </summary>
    Private salio_cancelar = False
    Private salio_aceptar = False

    Private Sub FCorregir_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        obj_opcion_calificacion = Compartida.OPCION_CALIFICACION_NO_PUBLICADA.NADA
    End Sub

    ''' <summary>
    ''' ShowDialog blocks until the form closes, so the value returned is whatever Accept, Cancel or
    ''' FormClosed last stored.
    ''' </summary>
    Public Function Mostrar_Dlg_FPreguntar() As Short
        ShowDialog()
        Return CShort(obj_opcion_calificacion)
    End Function

    Private Sub chbMostrar_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chbMostrar.CheckedChanged
        If CType(sender, CheckBox).CheckState = CheckState.Checked Then
            CType(sender, CheckBox).ForeColor = Color.Blue
            ' Unchecking the other box fires its handler, which stores NADA. The assignment below
            ' must therefore stay after this line, or the choice would be lost.
            chbEliminar.CheckState = CheckState.Unchecked
            chbEliminar.ForeColor = Color.Black
            obj_opcion_calificacion = Compartida.OPCION_CALIFICACION_NO_PUBLICADA.MOSTRAR_GUARDAR
        Else
            CType(sender, CheckBox).ForeColor = Color.Black
            obj_opcion_calificacion = Compartida.OPCION_CALIFICACION_NO_PUBLICADA.NADA
        End If
    End Sub

    Private Sub chbEliminar_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chbEliminar.CheckedChanged
        If CType(sender, CheckBox).CheckState = CheckState.Checked Then
            CType(sender, CheckBox).ForeColor = Color.Blue
            chbMostrar.CheckState = CheckState.Unchecked
            chbMostrar.ForeColor = Color.Black
            obj_opcion_calificacion = Compartida.OPCION_CALIFICACION_NO_PUBLICADA.ELIMINAR_CAPTURAR
        Else
            CType(sender, CheckBox).ForeColor = Color.Black
            obj_opcion_calificacion = Compartida.OPCION_CALIFICACION_NO_PUBLICADA.NADA
        End If
    End Sub

    Private Sub b_aceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_aceptar.Click
        ' With no option chosen, Accept only warns and the dialog stays open.
        If obj_opcion_calificacion = Compartida.OPCION_CALIFICACION_NO_PUBLICADA.NADA Then
            If chbEliminar.CheckState = CheckState.Unchecked AndAlso chbMostrar.CheckState = CheckState.Unchecked Then
                MessageBox.Show("Es necesario que seleccione una opción", "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        ElseIf obj_opcion_calificacion = Compartida.OPCION_CALIFICACION_NO_PUBLICADA.MOSTRAR_GUARDAR OrElse obj_opcion_calificacion = Compartida.OPCION_CALIFICACION_NO_PUBLICADA.ELIMINAR_CAPTURAR Then
            ' This flag stops FormClosed from overwriting the chosen option with CANCELAR.
            salio_aceptar = True
            Close()
        End If
    End Sub

    Private Sub b_aceptar_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles b_aceptar.MouseLeave
        b_aceptar.ForeColor = Color.Blue
        b_aceptar.BackColor = Color.White
    End Sub

    ''' <summary>
    ''' Hovering inverts the button colours, and MouseLeave restores them.
    ''' </summary>
    Private Sub b_aceptar_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles b_aceptar.MouseMove
        b_aceptar.ForeColor = Color.White
        b_aceptar.BackColor = Color.Blue
    End Sub

    Private Sub b_cancelar_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles b_cancelar.MouseLeave
        b_cancelar.ForeColor = Color.Red
        b_cancelar.BackColor = Color.White
    End Sub

    Private Sub b_cancelar_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles b_cancelar.MouseMove
        b_cancelar.ForeColor = Color.White
        b_cancelar.BackColor = Color.Red
    End Sub

    Private Sub b_cancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_cancelar.Click
        obj_opcion_calificacion = Compartida.OPCION_CALIFICACION_NO_PUBLICADA.CANCELAR
        salio_cancelar = True
        Me.Close()
    End Sub

    Private Sub FCorregir_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' A title-bar close sets neither flag, so the result becomes CANCELAR even if a box was
        ' checked.
        If salio_cancelar = False AndAlso salio_aceptar = False Then obj_opcion_calificacion = Compartida.OPCION_CALIFICACION_NO_PUBLICADA.CANCELAR
    End Sub

End Class
