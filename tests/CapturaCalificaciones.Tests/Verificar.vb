''' <summary>The checks the tests make; a failed one throws with what was expected.</summary>
Module Verificar

    ''' <summary>Connection string of the stand-in that tests/run.sh started (port CALIF_PUERTO).</summary>
    Public ReadOnly Cadena As String = Global.CapturaCalificaciones.My.MySettings.Default.conexion.Replace(",1433;", "," & If(Environment.GetEnvironmentVariable("CALIF_PUERTO"), "1433") & ";")

    Sub Igual(ByVal esperado As Object, ByVal real As Object, Optional ByVal que As String = "")
        If Not Object.Equals(esperado, real) Then
            Throw New Exception(que & " esperado <" & Convert.ToString(esperado) & "> obtenido <" & Convert.ToString(real) & ">")
        End If
    End Sub

    Sub Cierto(ByVal condicion As Boolean, Optional ByVal que As String = "")
        If Not condicion Then Throw New Exception("no se cumplió: " & que)
    End Sub

End Module
