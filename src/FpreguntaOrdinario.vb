' Asks the user to choose between saving and deleting through two mutually exclusive checkboxes,
' shown as a modal form. Carga_Dialogo opens the form and, once it closes, returns the choice held
' in obj_edo. The checkbox handlers set that choice, and the Load handler resets it to CANCELAR.
' Accept closes the form only after a choice is made, and Cancel closes it with CANCELAR. The
' buttons swap colours while the pointer is over them.
Imports System.Windows.Forms

Public Class FpreguntaOrdinario
    Public Enum EDO
        CANCELAR = 0
        GUARDAR = 1
        BORRAR = 2
    End Enum

    ''' <summary>
    ''' Holds the current choice that Carga_Dialogo returns; CANCELAR means that neither box is
    ''' checked.
    ''' </summary>
    Private obj_edo As EDO

    Private Sub FPreguntaOrdinario_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        chb_borrar.CheckState = Windows.Forms.CheckState.Unchecked
        chb_guardar.CheckState = Windows.Forms.CheckState.Unchecked
        obj_edo = EDO.CANCELAR
    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub b_aceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_aceptar.Click
        ' The form stays open until one of the boxes is checked.
        If obj_edo = EDO.CANCELAR Then
            MessageBox.Show("Es necesario que elegir una opción", "AVISO", _
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Blocks until the form closes, then returns the EDO value as a number: 0 for cancel, 1 for
    ''' save, 2 for delete.
    ''' </summary>
    Public Function Carga_Dialogo() As Int16
        Me.ShowDialog()

        Return obj_edo
    End Function

    Private Sub b_cancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_cancelar.Click
        obj_edo = EDO.CANCELAR
        Me.Close()
    End Sub

    Private Sub b_aceptar_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles b_aceptar.MouseLeave
        b_aceptar.ForeColor = Color.Blue
        b_aceptar.BackColor = Color.White
    End Sub

    ''' <summary>
    ''' MouseMove inverts the colours while the pointer hovers, and MouseLeave restores them.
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

    Private Sub chb_guardar_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chb_guardar.CheckStateChanged
        If CType(sender, CheckBox).CheckState = Windows.Forms.CheckState.Checked Then
            CType(sender, CheckBox).ForeColor = Color.Blue
            chb_borrar.ForeColor = Color.Black
            ' Unchecking the other box fires its handler, which sets obj_edo to CANCELAR, so
            ' GUARDAR must be assigned after this line.
            chb_borrar.CheckState = Windows.Forms.CheckState.Unchecked
            chb_borrar.Refresh()
            obj_edo = EDO.GUARDAR
        Else
            CType(sender, CheckBox).ForeColor = Color.Black
            obj_edo = EDO.CANCELAR
        End If
    End Sub

    Private Sub chb_borrar_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chb_borrar.CheckStateChanged
        If CType(sender, CheckBox).CheckState = Windows.Forms.CheckState.Checked Then
            CType(sender, CheckBox).ForeColor = Color.Red
            chb_guardar.ForeColor = Color.Black
            ' Unchecking save runs its handler, which resets obj_edo to CANCELAR, so BORRAR is
            ' assigned afterward.
            chb_guardar.CheckState = Windows.Forms.CheckState.Unchecked
            chb_guardar.Refresh()
            obj_edo = EDO.BORRAR
        Else
            CType(sender, CheckBox).ForeColor = Color.Black
            obj_edo = EDO.CANCELAR
        End If
    End Sub
End Class
