Partial Public Class FCapturaCalificaciones_Brasatro
    Inherits System.Windows.Forms.Form


    Private Function Inserta_lPonderacion_DataGridCYBEFEN(ByVal lponderacion As DataSet, ByVal dgv_datos As DataGridView, ByRef col_modificando As Int16, _
                                                           ByVal existe_parcial_ordinario As Boolean, ByVal existe_promedio_parcial As Boolean, ByVal existe_ordinario As Boolean, _
                    ByRef obj_inserto_ponderacion As ComunesCalif.Comunes.INSERTO_PONDERACION, ByRef regreso As Boolean) As DataGridView

        ' The helper is created on first use and then reused.
        If OBJ_COMUNES_CALIF Is Nothing Then
            OBJ_COMUNES_CALIF = New ComunesCalif.Comunes
        End If


        'Recorrer el arreglo lponderacion y debemos sacar la clave unica | calificacion | numero parcial
        If Not (lponderacion Is Nothing) AndAlso lponderacion.Tables.Count > 0 AndAlso lponderacion.Tables(0).Rows.Count > 0 Then

            ' This groups all rows by clave_unica. A repeated partial for the same student is
            ' added again rather than replaced.
            Dim dicCalifPorParcial As New Dictionary(Of Int32, List(Of CalificacionParcial))
            For Each dr As DataRow In lponderacion.Tables(0).Rows
                Dim id = Convert.ToInt32(dr("clave_unica"))
                Dim cal = dr("calificacion").ToString().Trim()
                Dim noP = Convert.ToInt32(dr("numero_parcial"))

                If dicCalifPorParcial.ContainsKey(id) = False Then
                    dicCalifPorParcial.Add(id, New List(Of CalificacionParcial))
                End If

                dicCalifPorParcial(id).Add(New CalificacionParcial(cal, noP))
            Next

            For Each id As Int32 In dicCalifPorParcial.Keys
                Dim lcp = dicCalifPorParcial(id)
                ' Non-numeric marks such as SD or NP are left out of the average.
                Dim lcpNum = lcp.Where(Function(x) IsNumeric(x.Calificacion)).ToList()

                ' The average is taken only with exactly two numeric grades, whatever their
                ' partial numbers. For example, 7 and 8 give 7.5. One numeric grade, or three,
                ' goes to the mark rules below.
                If lcpNum.Count = 2 Then
                    Dim promedio = lcpNum.Select(Function(x) Convert.ToDouble(x.Calificacion)).Average()

                    ' Only the first grid row with this clave_unica is written. If no row matches,
                    ' nothing changes and the insert flag keeps its old value.
                    For Each row As DataGridViewRow In dgv_datos.Rows
                        If Convert.ToInt32(row.Cells("clave_unica").Value) = id Then
                            row.Cells(col_modificando).Value = FormatearNumero(promedio)
                            ' For a one-exam subject, an average below 6 gets the SD grade type,
                            ' not the type of its own number.
                            If verificaSiEs1ExamenMa(ds_datos.Tables(14), clave_materia) = True AndAlso promedio < 6 Then
                                row.Cells(col_modificando + 1).Value = OBJ_COMUNES_CALIF.Regresa_TipoSDxCalificacion("SD", Nothing)
                            Else
                                row.Cells(col_modificando + 1).Value = OBJ_COMUNES_CALIF.Regresa_TipoSDxCalificacion(CStr(promedio), Nothing)
                            End If
                            obj_inserto_ponderacion = ComunesCalif.Comunes.INSERTO_PONDERACION.SE_INSERTO_PONDERACION
                            Exit For
                        End If
                    Next


                Else
                    ' Both partials are SD, so the final grade and its type are SD.
                    If lcp.Any(Function(x) x.Calificacion = "SD" And x.NumeroParcial = 9) AndAlso lcp.Any(Function(x) x.Calificacion = "SD" And x.NumeroParcial = 10) Then
                        For Each row As DataGridViewRow In dgv_datos.Rows
                            If Convert.ToInt32(row.Cells("clave_unica").Value) = id Then
                                row.Cells(col_modificando).Value = "SD"
                                row.Cells(col_modificando + 1).Value = OBJ_COMUNES_CALIF.Regresa_TipoSDxCalificacion("SD", Nothing)
                                obj_inserto_ponderacion = ComunesCalif.Comunes.INSERTO_PONDERACION.SE_INSERTO_PONDERACION
                                Exit For
                            End If
                        Next

                    ElseIf lcp.Any(Function(x) IsNumeric(x.Calificacion) AndAlso Convert.ToDouble(x.Calificacion) < 6 And IsNumeric(x.Calificacion) AndAlso Convert.ToDouble(x.Calificacion) >= 5 And x.NumeroParcial = 9) AndAlso lcp.Any(Function(x) x.Calificacion = "SD" And x.NumeroParcial = 10) Then
                        For Each row As DataGridViewRow In dgv_datos.Rows
                            If Convert.ToInt32(row.Cells("clave_unica").Value) = id Then
                                row.Cells(col_modificando).Value = "SD"
                                If verificaSiEs1ExamenMa(ds_datos.Tables(14), clave_materia) = True Then
                                    row.Cells(col_modificando + 1).Value = OBJ_COMUNES_CALIF.Regresa_TipoSDxCalificacion("SD", Nothing)
                                Else
                                    row.Cells(col_modificando + 1).Value = OBJ_COMUNES_CALIF.Regresa_TipoSDxCalificacion("05.5", Nothing)
                                End If
                                obj_inserto_ponderacion = ComunesCalif.Comunes.INSERTO_PONDERACION.SE_INSERTO_PONDERACION
                                Exit For
                            End If
                        Next

                    ElseIf lcp.Any(Function(x) IsNumeric(x.Calificacion) AndAlso Convert.ToDouble(x.Calificacion) < 5 And x.NumeroParcial = 9) AndAlso lcp.Any(Function(x) x.Calificacion = "SD" And x.NumeroParcial = 10) Then
                        For Each row As DataGridViewRow In dgv_datos.Rows
                            If Convert.ToInt32(row.Cells("clave_unica").Value) = id Then
                                row.Cells(col_modificando).Value = "SD"
                                ' An "RM" in the column to the left keeps the SD type. Otherwise
                                ' the type of 04.5 is used.
                                If row.Cells(col_modificando - 1).Value.trim() = "RM" Then
                                    row.Cells(col_modificando + 1).Value = OBJ_COMUNES_CALIF.Regresa_TipoSDxCalificacion("SD", Nothing)
                                    obj_inserto_ponderacion = ComunesCalif.Comunes.INSERTO_PONDERACION.SE_INSERTO_PONDERACION
                                Else
                                    row.Cells(col_modificando + 1).Value = OBJ_COMUNES_CALIF.Regresa_TipoSDxCalificacion("04.5", Nothing)
                                    obj_inserto_ponderacion = ComunesCalif.Comunes.INSERTO_PONDERACION.SE_INSERTO_PONDERACION
                                End If

                                Exit For
                            End If
                        Next

                    ElseIf lcp.Any(Function(x) IsNumeric(x.Calificacion) AndAlso Convert.ToDouble(x.Calificacion) >= 5 And x.NumeroParcial = 9) AndAlso lcp.Any(Function(x) x.Calificacion = "SD" And x.NumeroParcial = 10) Then
                        For Each row As DataGridViewRow In dgv_datos.Rows
                            If Convert.ToInt32(row.Cells("clave_unica").Value) = id Then
                                row.Cells(col_modificando).Value = "SD"
                                If row.Cells(col_modificando - 1).Value.trim() = "RM" Then
                                    row.Cells(col_modificando + 1).Value = OBJ_COMUNES_CALIF.Regresa_TipoSDxCalificacion("SD", Nothing)
                                    obj_inserto_ponderacion = ComunesCalif.Comunes.INSERTO_PONDERACION.SE_INSERTO_PONDERACION
                                Else
                                    row.Cells(col_modificando + 1).Value = OBJ_COMUNES_CALIF.Regresa_TipoSDxCalificacion("05.5", Nothing)
                                    obj_inserto_ponderacion = ComunesCalif.Comunes.INSERTO_PONDERACION.SE_INSERTO_PONDERACION
                                End If

                                Exit For
                            End If
                        Next

                    ElseIf lcp.Any(Function(x) IsNumeric(x.Calificacion) AndAlso Convert.ToDouble(x.Calificacion) <= 5 And x.NumeroParcial = 9) AndAlso lcp.Any(Function(x) x.Calificacion = "SD" And x.NumeroParcial = 10) Then
                        For Each row As DataGridViewRow In dgv_datos.Rows
                            If Convert.ToInt32(row.Cells("clave_unica").Value) = id Then
                                row.Cells(col_modificando).Value = "05.0"
                                row.Cells(col_modificando + 1).Value = OBJ_COMUNES_CALIF.Regresa_TipoSDxCalificacion("4.0", Nothing)
                                obj_inserto_ponderacion = ComunesCalif.Comunes.INSERTO_PONDERACION.SE_INSERTO_PONDERACION
                                Exit For
                            End If
                        Next

                    ElseIf lcp.Any(Function(x) IsNumeric(x.Calificacion) AndAlso Convert.ToDouble(x.Calificacion) >= 6 And x.NumeroParcial = 9) AndAlso lcp.Any(Function(x) x.Calificacion = "NP" And x.NumeroParcial = 10) Then
                        For Each row As DataGridViewRow In dgv_datos.Rows
                            If Convert.ToInt32(row.Cells("clave_unica").Value) = id Then
                                row.Cells(col_modificando).Value = "SD"
                                row.Cells(col_modificando + 1).Value = OBJ_COMUNES_CALIF.Regresa_TipoSDxCalificacion("05.5", Nothing)
                                obj_inserto_ponderacion = ComunesCalif.Comunes.INSERTO_PONDERACION.SE_INSERTO_PONDERACION
                                Exit For
                            End If
                        Next

                    End If
                End If


            Next

        End If

        ' This is set to True even when no row was written.
        regreso = True

        ' The same grid passed in is returned, with its cells changed in place.
        Inserta_lPonderacion_DataGridCYBEFEN = dgv_datos

    End Function

    Private Sub dgv_datos_ColumnHeaderMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgv_datos.ColumnHeaderMouseClick

    End Sub

    ''' <summary>
    ''' Handling DataError, even with an empty body, stops the grid from showing its default error
    ''' dialog, so bad cell values are dropped without notice.
    ''' </summary>
    Private Sub dgv_datos_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles dgv_datos.DataError

    End Sub

    ''' <summary>
    ''' Returns True when the row differs from the stored entry with the same clave_unica, or when
    ''' the stored list is missing or empty. Returns False when no entry matches.
    ''' </summary>
    Private Function Cambio_DatoxAlumno_Medicina(ByVal lista As ArrayList, ByVal obj As DataGridViewRow, ByVal es_ordinario As Boolean, ByVal col As Int16, ByVal facultad As String) As Boolean
        If Not (lista Is Nothing) AndAlso lista.Count > 0 Then
            For pos_x As Int16 = 0 To lista.Count - 1
                If DirectCast(lista(pos_x), CALXALUMNO).clave_unica = obj.Cells("clave_unica").Value Then

                    ' In partial capture, the grade is at col and the absences at col+1. Any error
                    ' while reading or comparing counts as a change.
                    If es_ordinario = False Then
                        Try
                            If (Regresa_Calificacion_Solo(obj, col + 1).Trim() <> CStr(DirectCast(lista(pos_x), CALXALUMNO).falta).Trim()) OrElse (Regresa_Calificacion_Solo(obj, col).Trim() <> DirectCast(lista(pos_x), CALXALUMNO).calificacion.Trim()) Then
                                Return True
                            End If
                        Catch ex As Exception
                            Return True
                        End Try

                    Else

                        ' In the ordinario capture, the grade columns step by two. For faculty 020
                        ' this compares the final grade at col and the partial average at col-2.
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

                    ' Only the first matching entry is compared.
                    Exit For
                End If
            Next
        Else
            Return True
        End If


        Return False

    End Function

End Class
