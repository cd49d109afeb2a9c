''' <summary>
''' Asks the teacher how many classes were taught in the partial being captured. Carga_Dialogo
''' returns that number, or 0 when cancelled.
''' </summary>
Public Class FClasesImpartidas

    Private no_clases As Short = 0

    Public Sub New(ByVal obj_tipo_examen As ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA)
        InitializeComponent()
        lab_texto_arriba.Text = "Número de clases impartidas en el parcial " & CShort(obj_tipo_examen)
    End Sub

    ''' <summary>Shows the dialog; grid validation stays off while it is open.</summary>
    Public Function Carga_Dialogo(ByRef iniciar_validacion As Boolean) As Short
        iniciar_validacion = False
        Me.ShowDialog()
        Return no_clases
    End Function

    Private Sub b_aceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_aceptar.Click
        If Not IsNumeric(tb_no_clases.Text) OrElse Val(tb_no_clases.Text) < 1 OrElse tb_no_clases.Text.Contains(".") Then
            MessageBox.Show("Es necesario que capture el número de clases impartidas", "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        no_clases = CShort(tb_no_clases.Text)
        Me.Close()
    End Sub

    Private Sub b_cancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_cancelar.Click
        no_clases = 0
        Me.Close()
    End Sub

End Class
