Imports System.Data.SqlClient

Namespace Global.ComunesCalif

    Partial Public Class Comunes

        ''' <summary>
        ''' Receipt numbers (clave_unica, no_recibo) of the students enrolled in the subject for the
        ''' exam of the given month and type. Nothing on error, with the reason in mensaje.
        ''' </summary>
        Public Function Consulta_No_Recibo_BD(ByVal ciclo As String, ByVal periodo As String, ByVal clave_materia As String, _
                ByRef mensaje As String, ByVal mes As Short, ByVal tipo_examen As Short, ByVal rpe As Integer, _
                ByVal cadena As String) As DataTable

            Dim DT As DataTable = Nothing
            Dim sqlconexion As New SqlConnection(cadena)
            Dim Ad As New SqlDataAdapter("Consulta_No_Recibo", sqlconexion)
            Ad.SelectCommand.CommandType = CommandType.StoredProcedure
            Ad.SelectCommand.Parameters.Add("@ciclo", SqlDbType.Char, 9).Value = ciclo
            Ad.SelectCommand.Parameters.Add("@periodo", SqlDbType.Char, 2).Value = periodo
            Ad.SelectCommand.Parameters.Add("@clave_materia", SqlDbType.Int, 5).Value = clave_materia
            Ad.SelectCommand.Parameters.Add("@mes", SqlDbType.Int, 2).Value = mes
            Ad.SelectCommand.Parameters.Add("@tipo_examen", SqlDbType.Int, 2).Value = tipo_examen
            Ad.SelectCommand.Parameters.Add("@rpe", SqlDbType.Int, 5).Value = rpe
            Try
                sqlconexion.Open()
                DT = New DataTable
                Ad.Fill(DT)
            Catch ex As Exception
                mensaje = ex.Message
                DT = Nothing
            Finally
                sqlconexion.Close()
                Ad.Dispose()
            End Try
            Return DT
        End Function

    End Class

End Namespace
