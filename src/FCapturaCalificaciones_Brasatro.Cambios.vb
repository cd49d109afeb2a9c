' Decides whether a student's grade row in the dgv_datos grid differs from the saved CALXALUMNO
' record with the same clave_unica. Cells are located by offsets from the grade column `col`, and
' which cells are checked depends on the exam type and the facultad code. Two empty grid event
' handlers sit alongside it.
Partial Public Class FCapturaCalificaciones_Brasatro
    Inherits System.Windows.Forms.Form



    Private Sub dgv_datos_ColumnHeaderMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgv_datos.ColumnHeaderMouseClick

    End Sub

    ''' <summary>
    ''' Because this event is handled, the grid does not show its default error dialog for bad cell
    ''' values; nothing else is done.
    ''' </summary>
    Private Sub dgv_datos_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles dgv_datos.DataError

    End Sub

    ''' <summary>
    ''' Returns True for a change and False when the values match or no record has this row's
    ''' clave_unica.
    ''' </summary>
    Private Function Cambio_DatoxAlumno_Medicina(ByVal lista As ArrayList, ByVal obj As DataGridViewRow, ByVal es_ordinario As Boolean, ByVal col As Int16, ByVal facultad As String) As Boolean
        If Not (lista Is Nothing) AndAlso lista.Count > 0 Then
            For pos_x As Int16 = 0 To lista.Count - 1
                If DirectCast(lista(pos_x), CALXALUMNO).clave_unica = obj.Cells("clave_unica").Value Then

                    If es_ordinario = False Then
                        Try
                            ' For non-ordinary exams, the absence count at col+1 and the grade at
                            ' col are checked, and any exception counts as a change.
                            If (Regresa_Calificacion_Solo(obj, col + 1).Trim() <> CStr(DirectCast(lista(pos_x), CALXALUMNO).falta).Trim()) OrElse (Regresa_Calificacion_Solo(obj, col).Trim() <> DirectCast(lista(pos_x), CALXALUMNO).calificacion.Trim()) Then
                                Return True
                            End If
                        Catch ex As Exception
                            Return True
                        End Try

                    Else

                        ' For "020", the grade at col and prom_par two cells left are compared,
                        ' e.g. col=6 checks cells 6 and 4.
                        If facultad = "020" Then
                            If Regresa_Calificacion_Solo(obj, col).Trim() <> DirectCast(lista(pos_x), CALXALUMNO).calificacion.Trim() Then
                                Return True
                            ElseIf Regresa_Calificacion_Solo(obj, col - 2).Trim() <> DirectCast(lista(pos_x), CALXALUMNO).prom_par.Trim() Then
                                Return True
                            End If

                        ElseIf facultad = "009" OrElse Me.facultad = "824" Then

                            If Regresa_Calificacion_Solo(obj, col).Trim() <> DirectCast(lista(pos_x), CALXALUMNO).calificacion.Trim() Then
                                Return True
                            ElseIf Regresa_Calificacion_Solo(obj, col - 2).Trim() <> DirectCast(lista(pos_x), CALXALUMNO).parc_ord.Trim() Then
                                Return True
                            ElseIf Regresa_Calificacion_Solo(obj, col - 4).Trim() <> DirectCast(lista(pos_x), CALXALUMNO).prom_par.Trim() Then
                                Return True
                            End If

                        Else
                            If Regresa_Calificacion_Solo(obj, col).Trim() <> DirectCast(lista(pos_x), CALXALUMNO).calificacion.Trim() Then
                                Return True
                            End If
                        End If

                    End If

                    ' Only the first matching record is checked.
                    Exit For
                End If
            Next
        Else
            ' An empty or missing list counts as a change.
            Return True
        End If


        Return False

    End Function

End Class
