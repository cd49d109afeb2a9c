Namespace Global.ComunesCalif

    Partial Public Class Comunes

        ''' <summary>
        ''' Text of an SD modality (the reg_adm column) from its id_modalidad_sd: 1 EO (goes to the
        ''' ordinary exam), 2 EE (extraordinary), 3 ET (title), 4 RM, 5 NA; anything else is blank.
        ''' </summary>
        Public Function Regresa_CadenaTipoSD(ByVal id_modalidad_sd As Object) As String
            If id_modalidad_sd Is Nothing OrElse id_modalidad_sd Is DBNull.Value OrElse Not IsNumeric(id_modalidad_sd) Then
                Return ""
            End If
            Select Case CInt(id_modalidad_sd)
                Case 1
                    Return "EO"
                Case 2
                    Return "EE"
                Case 3
                    Return "ET"
                Case 4
                    Return "RM"
                Case 5
                    Return "NA"
                Case Else
                    Return ""
            End Select
        End Function

    End Class

End Namespace
