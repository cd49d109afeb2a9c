' Keeps the extraordinary and title exam grades in a capture DataGridView in step with the
' database. Actualiza_Calificaciones_DataGridView_ExtraTitulo blanks the grid, runs the
' Consulta_Kardex stored procedure once per subject key, and passes the first result set to the
' kardex filler and the second to the partial-grade filler. Both fillers match grid rows by the
' clave_unica column. Volver_LLenar_Columnas_Corregidas re-applies stored corrections and uses
' Cambiar_ReadOnly to decide, from a pair of state codes, whether a grade cell unlocks or takes a
' copied value. Several methods address cells by offsets from a grade column, so they depend on
' the grid's column order.
Imports ComunesCalif
Imports System.Data.SqlClient
Partial Public Class FCapturaCalificaciones_Cybefen
    Inherits System.Windows.Forms.Form

#Region "Variables Generales"
#End Region
    ''' <summary>
    ''' Runs only for exam type 10 and otherwise returns the grid unchanged. Element 1 of
    ''' lista_correciones is read as the list of CORRECIONES to apply. Each correction is matched
    ''' against every grid row by clave_unica, so the work grows as corrections times rows. Cells
    ''' are addressed relative to columna: columna-2 is the value copied over on status 1, columna-1
    ''' is the state that is compared, columna is the grade, and columna+1 receives reg_adm.
    ''' </summary>
    Private Function Volver_LLenar_Columnas_Corregidas(ByVal dgv_datos As DataGridView, ByVal lista_correciones As ArrayList, ByVal clave_tipo_examen_tmp As Int16, ByVal columna As Int16) As DataGridView
        Dim regresar_status As Int16
        Dim i As Int16
        Dim lista_correcciones_tmp As ArrayList
        If clave_tipo_examen_tmp = 10 Then
            lista_correcciones_tmp = lista_correciones(1)
            i = 0
            For i = 0 To lista_correcciones_tmp.Count - 1 Step 1
                For j As Int16 = 0 To dgv_datos.Rows.Count - 1 Step 1
                    If CType(lista_correcciones_tmp(i), ComunesCalif.Comunes.CORRECIONES).clave_unica = dgv_datos.Rows(j).Cells("clave_unica").Value Then
                        dgv_datos.Rows(j).Cells(columna).Value = CType(lista_correcciones_tmp(i), ComunesCalif.Comunes.CORRECIONES).calificacion
                        ' The state cell is unlocked only long enough to write reg_adm into it,
                        ' and the next line locks it again.
                        dgv_datos.Rows(j).Cells(columna + 1).ReadOnly = False
                        dgv_datos.Rows(j).Cells(columna + 1).Value = CType(lista_correcciones_tmp(i), ComunesCalif.Comunes.CORRECIONES).reg_adm
                        dgv_datos.Rows(j).Cells(columna + 1).ReadOnly = True   'dejare bloqueado el de admision ya quelas correcciones guadas ahi el de adminsion
                        'checar el estado que contiene la celda para habilitarla para su edicion
                        'NOTA:si la calificacion  corresponde al estado EE se establece automaticamente la calificacion EE
                        '      y se bloquea la celda para que no se eedite
                        If Not dgv_datos.Rows(j).Cells(columna - 1).Value Is DBNull.Value Then
                            ' Cambiar_ReadOnly runs only when the correction's reg_adm differs
                            ' from the state in columna-1. Equal states leave the cells as they
                            ' were just written.
                            If CType(lista_correcciones_tmp(i), ComunesCalif.Comunes.CORRECIONES).reg_adm <> dgv_datos.Rows(j).Cells(columna - 1).Value Then
                                'se entra cuando el estado de la primera es diferente al estado de la columna actual y so es segunda columna
                                regresar_status = Me.Cambiar_ReadOnly(dgv_datos, columna - 1, j, CType(lista_correcciones_tmp(i), ComunesCalif.Comunes.CORRECIONES).reg_adm)
                                ' Status 0 (ET then EO, ET then EE, or EE then EO in
                                ' Cambiar_ReadOnly's order) unlocks the grade while the state cell
                                ' stays locked. A grade of SD whose state is not EO is then
                                ' blanked in both cells. For example, grade "SD " with state "EE"
                                ' becomes "" and "".
                                If regresar_status = 0 Then
                                    dgv_datos.Rows(j).Cells(columna).ReadOnly = False
                                    dgv_datos.Rows(j).Cells(columna + 1).ReadOnly = False
                                    dgv_datos.Rows(j).Cells(columna + 1).ReadOnly = True
                                    If CType(dgv_datos.Rows(j).Cells(columna).Value, String).Trim() = "SD" AndAlso CType(dgv_datos.Rows(j).Cells(columna + 1).Value, String).Trim() <> "EO" Then
                                        dgv_datos.Rows(j).Cells(columna).Value = ""
                                        dgv_datos.Rows(j).Cells(columna + 1).Value = ""
                                    End If
                                ElseIf regresar_status = 1 Then
                                    ' Status 1, where the first code is EO, copies columna-2 into
                                    ' the grade and locks it. Status -1 keeps the values and locks
                                    ' that were just written.
                                    dgv_datos.Rows(j).Cells(columna).Value = dgv_datos.Rows(j).Cells(columna - 2).Value
                                    dgv_datos.Rows(j).Cells(columna).ReadOnly = True

                                End If
                                ' Continue For resumes the row scan, so any further rows with the
                                ' same clave_unica are processed too.
                                Continue For
                            End If
                        End If
                    End If
                Next
            Next
        End If
        Return dgv_datos
    End Function
    ''' <summary>
    ''' Each control is refreshed right after its visibility changes, so the change is painted at
    ''' once rather than at the next idle repaint.
    ''' </summary>
    Private Sub Mostrar_NoActa(ByRef lab_no_acta As Label, ByRef chb_no_acta As CheckBox, ByRef tb_no_acta As TextBox, ByVal visible As Boolean)
        lab_no_acta.Visible = visible
        lab_no_acta.Refresh()
        chb_no_acta.Visible = visible
        chb_no_acta.Refresh()
        tb_no_acta.Visible = visible
        tb_no_acta.Refresh()
    End Sub
    ''' <summary>
    ''' Returns True when no deletion is called for. Otherwise it returns the result of the deletion
    ''' call.
    ''' </summary>
    Private Function Verificar_Calificaciones_Extra_TituloxAlumnosyTipoExamen(ByVal clave_unica As String, ByVal ciclo As String, ByVal periodo As String, ByVal grupo As String, ByVal clave_materia As String, ByVal rpe As String, ByVal calificacion_anterior As String, ByVal calificacion_actual As String, ByVal plan As Int16, ByVal carrera As String, ByVal generacion As Int16, ByVal sqlconexion As SqlConnection) As Boolean
        Dim eliminar_extraordinario, eliminar_titulo As Boolean
        Dim mensaje_error As String

        eliminar_extraordinario = False
        eliminar_titulo = False
        mensaje_error = ""
        ' Both flags start False, so no deletion runs unless Regresa_Examen_Borrar sets one of
        ' them.
        Compartida.Regresa_Examen_Borrar(calificacion_anterior, calificacion_actual, eliminar_extraordinario, eliminar_titulo, clave_unica, ciclo, periodo, grupo, clave_materia, rpe, plan, carrera, generacion, sqlconexion)
        If eliminar_extraordinario OrElse eliminar_titulo Then
            Dim es_valido As Boolean
            ' The deletion uses a new connection built from My.Settings.conexion, not the
            ' sqlconexion argument. Any error text it reports is shown before its result is
            ' returned.
            es_valido = Compartida.Elimina_Calificaciones_Extra_Titulo_BD(clave_unica, ciclo, periodo, clave_materia, clave_grupo, New SqlConnection(My.Settings.conexion), mensaje_error, rpe, eliminar_extraordinario, eliminar_titulo)
            If mensaje_error <> "" Then
                MessageBox.Show(mensaje_error, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            Return es_valido
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Returns 1 when the first code is EO and the second is EE or ET. Returns 0 for ET then EO, ET
    ''' then EE, or EE then EO. Every other pair returns -1, including equal or blank codes. For
    ''' example, "EO " and "ET" trim to EO and ET, giving 1. The function declares no return type,
    ''' so callers receive the number as Object.
    ''' </summary>
    Private Function Cambiar_ReadOnly(ByVal dgv_datos As DataGridView, ByVal columna As Int16, ByVal indice As Int16, ByVal estado_anterior As String)
        Dim estado_anterior_trim, estado_actual_trim As String
        estado_anterior_trim = ""
        estado_actual_trim = ""
        Try
            ' A Nothing argument throws on Trim and is treated as an empty code, which leads to
            ' -1.
            estado_anterior_trim = estado_anterior.Trim()
        Catch ex As Exception
            estado_anterior_trim = ""
        End Try
        Try
            ' A cell whose value is Nothing or has no Trim method throws here and is also treated
            ' as an empty code.
            estado_actual_trim = dgv_datos.Rows(indice).Cells(columna).Value.trim()
        Catch ex As Exception
            estado_actual_trim = ""
        End Try
        If (estado_anterior_trim = "EO" AndAlso estado_actual_trim = "EE" OrElse estado_anterior_trim = "EO" AndAlso estado_actual_trim = "ET") Then
            Return 1
        ElseIf (estado_anterior_trim = "ET" AndAlso (estado_actual_trim = "EO")) OrElse (estado_anterior_trim = "ET" AndAlso (estado_actual_trim = "EE")) OrElse (estado_anterior_trim = "EE" AndAlso estado_actual_trim = "EO") Then
            Return 0
        Else
            Return -1
        End If

    End Function
    ''' <summary>
    ''' The cells are blanked first so that students with no kardex row end up empty instead of
    ''' keeping older grades. The key list is built from the form's own cycle, period, career and
    ''' faculty values, while each query uses the ciclo and periodo arguments.
    ''' </summary>
    Private Sub Actualiza_Calificaciones_DataGridView_ExtraTitulo(ByVal clave_materia As String, ByVal clave_grupo As String, ByVal ciclo As String, ByVal periodo As String, ByVal rpe_profesor As String, ByRef dgv_datos As DataGridView, ByVal sqlconexion As SqlConnection)
        Dim DS_Kardex As DataSet
        Dim lista_claves_buscar_kardex As ArrayList
        Dim contador_error As Int16
        Call Limpia_Calificaciones_ExtraTitulo(dgv_datos)
        Dim OBJ_COMUNES_CALIFF As New Comunes
        lista_claves_buscar_kardex = OBJ_COMUNES_CALIFF.Regresa_ListaClaves_Buscar_Kardex(clave_materia, clave_grupo, Me.clave_ciclo_escolar, Me.periodo, My.Settings.conexion, Me.carrera, Me.facultad)
        DS_Kardex = Nothing
        contador_error = 0
        For i As Int16 = 0 To lista_claves_buscar_kardex.Count - 1 Step 1
            ' Consulta_Kardex_BD returns Nothing when there is no data, when it finds a -1 marker,
            ' or when an exception occurs. Only a -1 marker increments contador_error.
            DS_Kardex = Consulta_Kardex_BD(lista_claves_buscar_kardex(i), clave_grupo, ciclo, periodo, rpe_profesor, sqlconexion, contador_error)
            If Not DS_Kardex Is Nothing Then
                'aqui se hara el llenado de las calificaciones
                If (Not DS_Kardex.Tables(0) Is Nothing) AndAlso (DS_Kardex.Tables(0).Rows.Count > 0) Then
                    Call Insertar_Calificaciones_Kardex_ExtraTitulo(DS_Kardex.Tables(0), dgv_datos)
                End If
                'insert de parciales !!!!!
                If (Not DS_Kardex.Tables(1) Is Nothing) AndAlso (DS_Kardex.Tables(1).Rows.Count > 0) Then
                    Call Insertar_Calificaciones_AlumnosParciales_ExtraTitulo(DS_Kardex.Tables(1), dgv_datos)
                End If
            End If
        Next
        ' The message appears when every key returned a -1 marker. An empty key list also gives 0
        ' = 0, so the message shows then too.
        If (lista_claves_buscar_kardex.Count = contador_error) Then
            MessageBox.Show("Ocurrió un error. favor de volver a intentar el Guardar", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
        dgv_datos.Refresh()
    End Sub
    ''' <summary>
    ''' Each grid row is compared with every kardex row. On a clave_unica match, the exam type
    ''' chooses the destination column, and ordinary or unknown types are skipped. If several
    ''' matching rows share a type, the last one wins. Any exception stops the loops and shows one
    ''' generic message, and cells already written keep their values.
    ''' </summary>
    Private Sub Insertar_Calificaciones_Kardex_ExtraTitulo(ByVal DT_Kardex As DataTable, ByRef dgv_datos As DataGridView)
        Dim se_inserto_calificacion_al_kardex As Boolean
        Dim OBJ_COMUNES_CALIFF As New ComunesCalif.Comunes
        se_inserto_calificacion_al_kardex = False

        Try
            If Not dgv_datos Is Nothing AndAlso dgv_datos.Rows.Count > 0 Then
                For i_row As Int16 = 0 To dgv_datos.RowCount - 1 Step 1
                    If Not DT_Kardex Is Nothing AndAlso DT_Kardex.Rows.Count > 0 Then
                        For i_datatable As Int16 = 0 To DT_Kardex.Rows.Count - 1 Step 1
                            If dgv_datos.Rows(i_row).Cells("clave_unica").Value = DT_Kardex.Rows(i_datatable)("clave_unica") Then
                                Select Case DT_Kardex.Rows(i_datatable)("clave_tipo_examen")
                                    Case ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.MEDICINA_ORDINARIO
                                        ' Continue For moves on to the next kardex row for the
                                        ' same grid row.
                                        Continue For
                                    Case ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.MEDICINA_EXTRAORDINARIO
                                        dgv_datos.Rows(i_row).Cells("extraordinario").Value = DT_Kardex.Rows(i_datatable)("calificacion")
                                    Case ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.MEDICINA_TITULO
                                        dgv_datos.Rows(i_row).Cells("titulo").Value = DT_Kardex.Rows(i_datatable)("calificacion")
                                    Case Else
                                        Continue For
                                End Select
                            End If
                        Next
                    End If
                Next
            End If
        Catch ex As Exception
            MessageBox.Show("Error al actualizar calificaciones", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Matches rows the same way as the kardex filler, but uses only rows of type
    ''' MEDICINA_EXTRAORDINARIO_PARCIAL_ALUMNO and writes them to parcial_extraordinario. The last
    ''' matching row wins.
    ''' </summary>
    Private Sub Insertar_Calificaciones_AlumnosParciales_ExtraTitulo(ByVal DT_AlumnosParciales As DataTable, ByRef dgv_datos As DataGridView)
        Dim se_inserto_calificacion_al_kardex As Boolean
        Dim OBJ_COMUNES_CALIFF As New ComunesCalif.Comunes
        se_inserto_calificacion_al_kardex = False

        Try
            If Not dgv_datos Is Nothing AndAlso dgv_datos.Rows.Count > 0 Then
                For i_row As Int16 = 0 To dgv_datos.RowCount - 1 Step 1
                    If Not DT_AlumnosParciales Is Nothing AndAlso DT_AlumnosParciales.Rows.Count > 0 Then
                        For i_datatable As Int16 = 0 To DT_AlumnosParciales.Rows.Count - 1 Step 1
                            If dgv_datos.Rows(i_row).Cells("clave_unica").Value = DT_AlumnosParciales.Rows(i_datatable)("clave_unica") Then
                                If DT_AlumnosParciales.Rows(i_datatable)("clave_tipo_examen") = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.MEDICINA_EXTRAORDINARIO_PARCIAL_ALUMNO Then
                                    dgv_datos.Rows(i_row).Cells("parcial_extraordinario").Value = DT_AlumnosParciales.Rows(i_datatable)("calificacion")
                                End If
                            End If
                        Next
                    End If
                Next
            End If
        Catch ex As Exception
            MessageBox.Show("Error al actualizar calificaciones", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Only extraordinario and titulo are blanked. parcial_extraordinario keeps its value until a
    ''' matching partial row overwrites it.
    ''' </summary>
    Private Sub Limpia_Calificaciones_ExtraTitulo(ByRef dgv_datos As DataGridView)
        Try
            If Not dgv_datos Is Nothing AndAlso dgv_datos.Rows.Count > 0 Then
                For i_row As Int16 = 0 To dgv_datos.RowCount - 1 Step 1
                    dgv_datos.Rows(i_row).Cells("extraordinario").Value = ""
                    dgv_datos.Rows(i_row).Cells("titulo").Value = ""
                Next
            End If
        Catch ex As Exception
            MessageBox.Show("Error al actualizar calificaciones", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Runs the Consulta_Kardex stored procedure. clave_materia and rpe_profesor are strings bound
    ''' to Int parameters, so they must convert to integers. Both Tables(0) and Tables(1) are read,
    ''' so the procedure is expected to return two result sets: kardex grades first, then partial
    ''' grades.
    ''' </summary>
    Private Function Consulta_Kardex_BD(ByVal clave_materia As String, ByVal clave_grupo As String, ByVal ciclo As String, ByVal periodo As String, ByVal rpe_profesor As String, ByVal sqlconexion As SqlConnection, ByRef contador_error As Int16) As DataSet
        Dim consulta As New SqlDataAdapter("Consulta_Kardex", sqlconexion)
        Dim DS_Consulta_Kardex As DataSet
        consulta.SelectCommand.CommandType = CommandType.StoredProcedure
        consulta.SelectCommand.Parameters.Add("@clave_materia", SqlDbType.Int, 5)
        consulta.SelectCommand.Parameters("@clave_materia").Value = clave_materia

        consulta.SelectCommand.Parameters.Add("@clave_grupo", SqlDbType.Char, 3)
        consulta.SelectCommand.Parameters("@clave_grupo").Value = clave_grupo

        consulta.SelectCommand.Parameters.Add("@ciclo", SqlDbType.Char, 9)
        consulta.SelectCommand.Parameters("@ciclo").Value = ciclo

        consulta.SelectCommand.Parameters.Add("@periodo", SqlDbType.Char, 2)
        consulta.SelectCommand.Parameters("@periodo").Value = periodo

        consulta.SelectCommand.Parameters.Add("@rpe", SqlDbType.Int, 5)
        consulta.SelectCommand.Parameters("@rpe").Value = rpe_profesor
        Try
            ' The method opens and closes the connection itself, so the caller must pass a
            ' connection that is not yet open.
            sqlconexion.Open()
            DS_Consulta_Kardex = New DataSet
            consulta.Fill(DS_Consulta_Kardex)
            consulta.Dispose()
            sqlconexion.Close()
            If Not DS_Consulta_Kardex Is Nothing Then
                'el that se encarga cuando la consulta trajo datos
                If ((Not DS_Consulta_Kardex.Tables(0) Is Nothing AndAlso DS_Consulta_Kardex.Tables(0).Rows.Count > 0) OrElse (Not DS_Consulta_Kardex.Tables(1) Is Nothing AndAlso DS_Consulta_Kardex.Tables(1).Rows.Count > 0)) Then
                    ' A -1 in the first cell of either table marks a failed query, which is
                    ' counted and returns Nothing. A query with no rows in either table also
                    ' returns Nothing but is not counted.
                    If Not DS_Consulta_Kardex.Tables(0) Is Nothing AndAlso DS_Consulta_Kardex.Tables(0).Rows.Count > 0 AndAlso DS_Consulta_Kardex.Tables(0).Rows(0)(0) = -1 Then
                        contador_error = contador_error + 1
                    ElseIf Not DS_Consulta_Kardex.Tables(1) Is Nothing AndAlso DS_Consulta_Kardex.Tables(1).Rows.Count > 0 AndAlso DS_Consulta_Kardex.Tables(1).Rows(0)(0) = -1 Then
                        contador_error = contador_error + 1
                    Else
                        Return DS_Consulta_Kardex
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("Ocurrió un error. favor de volver a intentar.", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' Every path that does not return data ends here, including the exception path. The
        ' connection is closed and the adapter disposed before Nothing is returned.
        If sqlconexion.State = ConnectionState.Open Then
            sqlconexion.Close()
        End If
        consulta.Dispose()
        Return Nothing
    End Function
    ''' <summary>
    ''' Appends entries from lista_revalidadas to lista_revalidadas_total, changing and returning
    ''' that same instance. For example, total {A, B} merged with {B, C} becomes {A, B, C}. Items
    ''' added earlier are checked too, so {C, C} merged into {A} yields {A, C}.
    ''' </summary>
    Private Function Inserta_ListaRevalidadasFinal(ByVal lista_revalidadas_total As ArrayList, ByVal lista_revalidadas As ArrayList) As ArrayList
        Dim inserto As Boolean = False
        If Not lista_revalidadas_total Is Nothing AndAlso lista_revalidadas_total.Count > 0 Then
            'se agregean
            'primero der revisa que no esten en la lista final de revalidadas
            If Not lista_revalidadas Is Nothing AndAlso lista_revalidadas.Count > 0 Then
                For i_lista_r_tmp As Int16 = 0 To lista_revalidadas.Count - 1 Step 1
                    For i_lista_r As Int16 = 0 To lista_revalidadas_total.Count - 1 Step 1
                        If lista_revalidadas_total(i_lista_r) = lista_revalidadas(i_lista_r_tmp) Then
                            ' Here inserto means the item is already present. It is reset after
                            ' each item so the next one starts unmarked.
                            inserto = True
                            Exit For
                        End If
                    Next
                    If inserto = False Then
                        lista_revalidadas_total.Add(lista_revalidadas(i_lista_r_tmp))
                    Else
                        inserto = False
                    End If
                Next
            End If
        Else
            'si no se han insertado revalidadadas se toda la lista sin verificar lo que estan dentro
            If Not lista_revalidadas Is Nothing AndAlso lista_revalidadas.Count > 0 Then
                For i_lista_revalidadas As Int16 = 0 To lista_revalidadas.Count - 1 Step 1
                    lista_revalidadas_total.Add(lista_revalidadas(i_lista_revalidadas))
                Next
            End If
        End If
        Return lista_revalidadas_total
    End Function
#Region "Linea Cybefen"
    ''' <summary>
    ''' Reads the cell three columns left of columna. It returns True when that cell is DBNull,
    ''' empty or any code other than EO, and False only for EO.
    ''' </summary>
    Private Function CondicionesEspeciales(ByVal row As DataGridViewRow, ByVal columna As Int16) As Boolean
        'ESTAS SON CONDIONES ESPECIALES PARA LA CARRERAS EXLUSIVAS DE CYBEFEN
        If row.Cells(columna - 3).Value Is DBNull.Value OrElse row.Cells(columna - 3).Value = "" Then
            Return True
        ElseIf row.Cells(columna - 3).Value <> "EO" Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Blanks the grade column and the column after it in every row. inserto_calificaciones is set
    ''' True if at least one row exists; with no rows it keeps the value passed in. The shared
    ''' OBJ_COMUNES_CALIF is created on first use.
    ''' </summary>
    Private Function Inserta_CalificacionesVacias(ByVal lponderacion As ArrayList, ByVal dgv_datos As DataGridView, ByRef inserto_calificaciones As Boolean, ByVal col_modificando As Int16) As DataGridView
        If OBJ_COMUNES_CALIF Is Nothing Then
            OBJ_COMUNES_CALIF = New Comunes
        End If
        'se inserta vacio al nuevo kardex y calificaciones parciales
        For i_row As Int16 = 0 To dgv_datos.Rows.Count - 1 Step 1
            dgv_datos.Rows(i_row).Cells(col_modificando).Value = "" 'inserta vacio en el kardex
            dgv_datos.Rows(i_row).Cells(col_modificando + 1).Value = ""
            inserto_calificaciones = True
        Next
        Return dgv_datos
    End Function
#End Region
End Class
