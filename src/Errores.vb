Public Class Errores

    Private Sub Errores_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Public Sub New(ByVal lista As ArrayList)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        If Not lista Is Nothing AndAlso lista.Count > 0 Then
            Dim cadena As String = ""
            For i As Int16 = 0 To CType(lista.Count - 1, Int16)
                ' The line break goes only between items, so A and B give "A", vbCrLf, "B".
                If cadena <> "" Then
                    cadena &= vbCrLf & lista.Item(i)
                Else
                    cadena = lista.Item(i)
                End If
            Next
            tbErrores.Text = cadena
        End If

    End Sub

End Class
