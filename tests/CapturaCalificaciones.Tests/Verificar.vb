''' <summary>The checks the tests make; a failed one throws with what was expected.</summary>
Module Verificar

    Sub Igual(ByVal esperado As Object, ByVal real As Object, Optional ByVal que As String = "")
        If Not Object.Equals(esperado, real) Then
            Throw New Exception(que & " esperado <" & Convert.ToString(esperado) & "> obtenido <" & Convert.ToString(real) & ">")
        End If
    End Sub

    Sub Cierto(ByVal condicion As Boolean, Optional ByVal que As String = "")
        If Not condicion Then Throw New Exception("no se cumplió: " & que)
    End Sub

End Module
