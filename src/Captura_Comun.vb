''' <summary>Routines that more than one capture screen calls.</summary>
Module Captura_Comun

    'Mostrar Morosos SD_DERECHO
    Public Sub MuestraMorosos(ByRef dgv_datos As DataGridView, ByVal col_modificando As Short, ByVal DS_Datos As DataSet)
        Dim moroso As Boolean = False

        If dgv_datos.Rows.Count > 0 Then
            For i As Integer = 0 To dgv_datos.Rows.Count - 1

                ' Reset for each grid row, so a current student found earlier does not skip the
                ' colouring of the next one.
                moroso = False

                If DS_Datos.Tables(16).Rows.Count <> 0 Then
                    For j As Integer = 0 To DS_Datos.Tables(16).Rows.Count - 1
                        ' Cell 1 holds the student key, which is compared with clave_unica in
                        ' table 16 of the DataSet.
                        If CInt(dgv_datos.Rows(i).Cells(1).Value) = DS_Datos.Tables(16).Rows(j)("clave_unica") Then

                            ' A matching row with payments current sets moroso and ends the
                            ' search, so that cell's colour is left as it was.
                            If DS_Datos.Tables(16).Rows(j)("pagos_al_corriente") = True Then
                                moroso = True
                                Exit For
                            Else

                                ' A matching row with a payment extension shows yellow; without
                                ' one it shows orange-red.
                                If DS_Datos.Tables(16).Rows(j)("prorroga_pago") = True Then
                                    dgv_datos.Rows(i).Cells(col_modificando).Style.BackColor = Color.Yellow
                                Else
                                    dgv_datos.Rows(i).Cells(col_modificando).Style.BackColor = Color.OrangeRed
                                End If

                            End If

                        End If

                        If moroso = False Then
                            ' At the last row of table 16, a student not found current turns
                            ' orange-red unless already yellow. With 3 rows, a key that matches
                            ' none is coloured at j = 2.
                            If j = DS_Datos.Tables(16).Rows.Count - 1 Then 'Buscar que tenga estado_al_corriente
                                If dgv_datos.Rows(i).Cells(col_modificando).Style.BackColor <> Color.Yellow Then
                                    dgv_datos.Rows(i).Cells(col_modificando).Style.BackColor = Color.OrangeRed
                                End If
                            End If
                        End If
                    Next
                Else
                    ' With table 16 empty, every student is coloured orange-red.
                    dgv_datos.Rows(i).Cells(col_modificando).Style.BackColor = Color.OrangeRed
                End If

            Next
        End If
    End Sub

End Module
