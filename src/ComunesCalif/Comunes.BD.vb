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

        ''' <summary>
        ''' Number of partials of the subject in the plan and degree (0 when the subject is not in
        ''' the plan, or on error).
        ''' </summary>
        Public Function ObtenerNumeroParciales(ByVal clave_materia As String, ByVal plan As Short, ByVal carrera As String, _
                ByVal cadena As String) As Integer

            Dim numero_parciales As Integer = 0
            Dim DT As New DataTable
            Dim sqlconexion As New SqlConnection(cadena)
            Dim Ad As New SqlDataAdapter("Obtener_Numero_Parciales", sqlconexion)
            Ad.SelectCommand.CommandType = CommandType.StoredProcedure
            Ad.SelectCommand.Parameters.Add("@clave_materia", SqlDbType.Int, 5).Value = clave_materia
            Ad.SelectCommand.Parameters.Add("@plan", SqlDbType.Int, 4).Value = plan
            Ad.SelectCommand.Parameters.Add("@carrera", SqlDbType.Char, 3).Value = carrera
            Try
                sqlconexion.Open()
                Ad.Fill(DT)
                If DT.Rows.Count > 0 AndAlso Not DT.Rows(0).Item(0) Is DBNull.Value Then
                    numero_parciales = CInt(DT.Rows(0).Item(0))
                End If
            Catch ex As Exception
                numero_parciales = 0
            Finally
                sqlconexion.Close()
                Ad.Dispose()
            End Try
            Return numero_parciales
        End Function

        ''' <summary>
        ''' Capture dates (clave_ciclo_escolar, periodo, fecha_inicio, fecha_fin) of the cycle given
        ''' to setCiclo, or of every cycle when none was. With no dates, or on error, Nothing and
        ''' mensaje tells why.
        ''' </summary>
        Public Function Regresa_CiclosEscolares_BD(ByRef mensaje As String, ByVal cadena As String) As DataTable

            Dim DT As DataTable = Nothing
            Dim sqlconexion As New SqlConnection(cadena)
            Dim Ad As New SqlDataAdapter("Regresa_CiclosEscolares", sqlconexion)
            Ad.SelectCommand.CommandType = CommandType.StoredProcedure
            Ad.SelectCommand.Parameters.Add("@ciclo", SqlDbType.Char, 9).Value = clave_ciclo_escolar
            Try
                sqlconexion.Open()
                DT = New DataTable
                Ad.Fill(DT)
                If DT.Rows.Count = 0 Then
                    mensaje = "No están registradas las fechas del ciclo escolar,"
                    DT = Nothing
                End If
            Catch ex As Exception
                mensaje = ex.Message
                DT = Nothing
            Finally
                sqlconexion.Close()
                Ad.Dispose()
            End Try
            Return DT
        End Function

        ''' <summary>
        ''' Everything a capture screen loads for the group, as the tables of one DataSet that the
        ''' screens read by position (the layout heads the procedure Consulta_Capturas). ordinario is
        ''' 0 for partial capture and 1 for ordinary capture. Nothing on error.
        ''' </summary>
        Public Function Consulta_Capturas_BD(ByVal ciclo As String, ByVal periodo As String, ByVal clave_grupo As String, _
                ByVal clave_materia As String, ByVal captura As String, ByVal ordinario As Short, ByVal cadena As String) As DataSet

            Dim DS As DataSet = Nothing
            Dim sqlconexion As New SqlConnection(cadena)
            Dim Ad As New SqlDataAdapter("Consulta_Capturas", sqlconexion)
            Ad.SelectCommand.CommandType = CommandType.StoredProcedure
            Ad.SelectCommand.Parameters.Add("@ciclo", SqlDbType.Char, 9).Value = ciclo
            Ad.SelectCommand.Parameters.Add("@periodo", SqlDbType.Char, 2).Value = periodo
            Ad.SelectCommand.Parameters.Add("@grupo", SqlDbType.Char, 3).Value = clave_grupo
            Ad.SelectCommand.Parameters.Add("@clave_materia", SqlDbType.Int, 5).Value = clave_materia
            Ad.SelectCommand.Parameters.Add("@captura", SqlDbType.VarChar, 80).Value = captura
            Ad.SelectCommand.Parameters.Add("@ordinario", SqlDbType.Int, 1).Value = ordinario
            Try
                sqlconexion.Open()
                DS = New DataSet
                Ad.Fill(DS)
            Catch ex As Exception
                DS = Nothing
            Finally
                sqlconexion.Close()
                Ad.Dispose()
            End Try
            Return DS
        End Function

        ''' <summary>
        ''' Keys (clave_materia) of the English subjects, whose absent and dispensation marks are
        ''' accepted; clave_materia narrows it to one subject ("" = all). Nothing on error.
        ''' </summary>
        Public Function Regresa_Claves_Ingles_TE(ByVal cadena As String, Optional ByVal clave_materia As String = "") As DataTable

            Dim DT As DataTable = Nothing
            Dim sqlconexion As New SqlConnection(cadena)
            Dim Ad As New SqlDataAdapter("Regresa_Claves_Ingles", sqlconexion)
            Ad.SelectCommand.CommandType = CommandType.StoredProcedure
            Ad.SelectCommand.Parameters.Add("@clave_materia", SqlDbType.VarChar, 5).Value = clave_materia
            Try
                sqlconexion.Open()
                DT = New DataTable
                Ad.Fill(DT)
            Catch ex As Exception
                DT = Nothing
            Finally
                sqlconexion.Close()
                Ad.Dispose()
            End Try
            Return DT
        End Function

        ''' <summary>
        ''' The subjects of a degree's study plan (clave_materia, materia, cve_carrera,
        ''' cve_plan_estudios, numero_parciales); clave_materia narrows it to one subject ("" = all). Empty when the plan has none, Nothing on error.
        ''' </summary>
        Public Function Consulta_MateriasxPlaneEstudioxCarreraxPlan_TE(ByVal carrera As String, ByVal plan As Short, _
                ByVal cadena As String, Optional ByVal clave_materia As String = "") As DataTable

            Dim DT As DataTable = Nothing
            Dim sqlconexion As New SqlConnection(cadena)
            Dim Ad As New SqlDataAdapter("Consulta_MateriasxPlanEstudio", sqlconexion)
            Ad.SelectCommand.CommandType = CommandType.StoredProcedure
            Ad.SelectCommand.Parameters.Add("@carrera", SqlDbType.Char, 3).Value = carrera
            Ad.SelectCommand.Parameters.Add("@plan", SqlDbType.Int, 4).Value = plan
            Ad.SelectCommand.Parameters.Add("@clave_materia", SqlDbType.VarChar, 5).Value = clave_materia
            Try
                sqlconexion.Open()
                DT = New DataTable
                Ad.Fill(DT)
            Catch ex As Exception
                DT = Nothing
            Finally
                sqlconexion.Close()
                Ad.Dispose()
            End Try
            Return DT
        End Function

        ''' <summary>The whole study plan of a student's degree and plan (same columns).</summary>
        Public Function Consulta_MateriasxPlaneEstudio_TE(ByVal carrera As String, ByVal plan As Short, ByVal cadena As String) As DataTable
            Return Consulta_MateriasxPlaneEstudioxCarreraxPlan_TE(carrera, plan, cadena, "")
        End Function

        ''' <summary>
        ''' Dates of the stage being captured. They come from the row of that stage in DT_FECHAS, the
        ''' DataSet table at position indice (1 published partial stages, 3 kardex, 11 unpublished
        ''' stages); when that table holds no such row they come from what the group already saved
        ''' (procedure Regresa_Fechas_Captura). A date left "" means none. The kardex row also gives
        ''' the act number and date. On error hubo_error is set and salirr lets the form close.
        ''' </summary>
        Public Sub Regresa_FechaxIndice_tabla(ByVal indice As Short, ByVal DT_FECHAS As DataTable, ByVal clave_materia As String, _
                ByVal tipo_examen As TIPOSEXAMEN_MEDICINA, ByVal ordinario As Boolean, ByVal publicada As Boolean, _
                ByRef fecha_aplicacion As String, ByRef fecha_entrega As String, ByVal mes As Short, ByVal clave_grupo As String, _
                ByVal cadena As String, ByVal ciclo As String, ByVal periodo As String, ByVal plan As Short, ByVal carrera As String, _
                ByVal rpe As String, ByRef no_acta As String, ByRef fecha_acta As String, ByRef hubo_error As Boolean, _
                ByRef salirr As SALIDA)

            Dim renglon As DataRow = Nothing
            hubo_error = False
            Try
                If Not DT_FECHAS Is Nothing AndAlso (indice = TABLAS.FECHAS_P OrElse indice = TABLAS.FECHAS_REQ OrElse indice = TABLAS.FECHAS_ORD) Then
                    For Each fila As DataRow In DT_FECHAS.Rows
                        If DT_FECHAS.Columns.Contains("numero_parcial") Then
                            If fila("numero_parcial") Is DBNull.Value OrElse CInt(fila("numero_parcial")) <> tipo_examen Then Continue For
                            If DT_FECHAS.Columns.Contains("ordinario") AndAlso indice = TABLAS.FECHAS_ORD AndAlso CBool(fila("ordinario")) <> ordinario Then Continue For
                        ElseIf DT_FECHAS.Columns.Contains("clave_tipo_examen") Then
                            If fila("clave_tipo_examen") Is DBNull.Value OrElse CInt(fila("clave_tipo_examen")) <> tipo_examen Then Continue For
                        Else
                            Continue For
                        End If
                        renglon = fila
                        Exit For
                    Next
                End If

                If renglon Is Nothing Then
                    Dim DT As New DataTable
                    Dim sqlconexion As New SqlConnection(cadena)
                    Dim Ad As New SqlDataAdapter("Regresa_Fechas_Captura", sqlconexion)
                    Ad.SelectCommand.CommandType = CommandType.StoredProcedure
                    Ad.SelectCommand.Parameters.Add("@ciclo", SqlDbType.Char, 9).Value = ciclo
                    Ad.SelectCommand.Parameters.Add("@periodo", SqlDbType.Char, 2).Value = periodo
                    Ad.SelectCommand.Parameters.Add("@grupo", SqlDbType.Char, 3).Value = clave_grupo
                    Ad.SelectCommand.Parameters.Add("@clave_materia", SqlDbType.Int, 5).Value = clave_materia
                    Ad.SelectCommand.Parameters.Add("@rpe", SqlDbType.Int, 5).Value = rpe
                    Ad.SelectCommand.Parameters.Add("@tipo_examen", SqlDbType.Int, 2).Value = CInt(tipo_examen)
                    Ad.SelectCommand.Parameters.Add("@ordinario", SqlDbType.Int, 1).Value = IIf(ordinario, 1, 0)
                    Ad.SelectCommand.Parameters.Add("@mes", SqlDbType.Int, 2).Value = mes
                    Try
                        sqlconexion.Open()
                        Ad.Fill(DT)
                    Finally
                        sqlconexion.Close()
                        Ad.Dispose()
                    End Try
                    If DT.Rows.Count > 0 Then renglon = DT.Rows(0)
                End If

                If Not renglon Is Nothing Then
                    If Not renglon("fecha_aplicacion_examen") Is DBNull.Value Then fecha_aplicacion = CDate(renglon("fecha_aplicacion_examen")).ToShortDateString
                    If Not renglon("fecha_entrega_calificaciones") Is DBNull.Value Then fecha_entrega = CDate(renglon("fecha_entrega_calificaciones")).ToShortDateString
                    If renglon.Table.Columns.Contains("numero_acta") AndAlso Not renglon("numero_acta") Is DBNull.Value Then no_acta = CStr(renglon("numero_acta")).Trim
                    If renglon.Table.Columns.Contains("fecha_acta") AndAlso Not renglon("fecha_acta") Is DBNull.Value Then fecha_acta = CDate(renglon("fecha_acta")).ToShortDateString
                End If
            Catch ex As Exception
                hubo_error = True
                salirr = SALIDA.SALIR_ERROR
            End Try
        End Sub

        ''' <summary>
        ''' Subject keys to look up in the kardex for the group: the subject captured and the
        ''' subjects its students' enrolments write to (clave_materia_insertar). Empty on error.
        ''' </summary>
        Public Function Regresa_ListaClaves_Buscar_Kardex(ByVal clave_materia As String, ByVal clave_grupo As String, ByVal ciclo As String, _
                ByVal periodo As String, ByVal cadena As String, ByVal carrera As String, ByVal facultad As String) As ArrayList

            Dim lista As New ArrayList
            Dim DT As New DataTable
            Dim sqlconexion As New SqlConnection(cadena)
            Dim Ad As New SqlDataAdapter("Regresa_ListaClaves_Kardex", sqlconexion)
            Ad.SelectCommand.CommandType = CommandType.StoredProcedure
            Ad.SelectCommand.Parameters.Add("@clave_materia", SqlDbType.Int, 5).Value = clave_materia
            Ad.SelectCommand.Parameters.Add("@grupo", SqlDbType.Char, 3).Value = clave_grupo
            Ad.SelectCommand.Parameters.Add("@ciclo", SqlDbType.Char, 9).Value = ciclo
            Ad.SelectCommand.Parameters.Add("@periodo", SqlDbType.Char, 2).Value = periodo
            Try
                sqlconexion.Open()
                Ad.Fill(DT)
                For Each fila As DataRow In DT.Rows
                    lista.Add(CStr(fila("clave_materia")))
                Next
            Catch ex As Exception
                lista.Clear()
            Finally
                sqlconexion.Close()
                Ad.Dispose()
            End Try
            Return lista
        End Function

        ''' <summary>
        ''' Subjects a revalidated (or equivalent) student's grade of the captured subject goes to;
        ''' modalidad receives the modality's name. Empty when the student has none, or on error.
        ''' </summary>
        Public Function Regresa_Lista_Materias_Revalidadas(ByVal clave_unica As String, ByVal clave_materia As String, ByVal clave_grupo As String, _
                ByVal cadena As String, ByRef modalidad As String, ByVal ciclo As String, ByVal periodo As String, ByVal carrera As String, _
                ByVal id_tipo_modalidad As Short, ByVal aplica As Short, ByVal generacion As Short, ByVal plan_alumno As Short, _
                ByVal plan As Short, ByVal lista_aplica As ArrayList) As ArrayList

            Dim lista As New ArrayList
            Dim DT As New DataTable
            Dim sqlconexion As New SqlConnection(cadena)
            Dim Ad As New SqlDataAdapter("Regresa_Lista_Materias_Revalidadas", sqlconexion)
            Ad.SelectCommand.CommandType = CommandType.StoredProcedure
            Ad.SelectCommand.Parameters.Add("@clave_unica", SqlDbType.Int, 7).Value = clave_unica
            Ad.SelectCommand.Parameters.Add("@clave_materia", SqlDbType.Int, 5).Value = clave_materia
            Ad.SelectCommand.Parameters.Add("@id_tipo_modalidad", SqlDbType.Int, 2).Value = id_tipo_modalidad
            Try
                sqlconexion.Open()
                Ad.Fill(DT)
                For Each fila As DataRow In DT.Rows
                    lista.Add(CStr(fila("clave_materia")))
                    modalidad = CStr(fila("modalidad"))
                Next
            Catch ex As Exception
                lista.Clear()
            Finally
                sqlconexion.Close()
                Ad.Dispose()
            End Try
            Return lista
        End Function

        ''' <summary>
        ''' The student's kardex rows of a subject (any cycle) in the plan, degree and generation.
        ''' Nothing on error.
        ''' </summary>
        Public Function RegresaMateriaKardex_x_ClaveUnica_BD(ByVal clave_unica As String, ByVal clave_materia As String, ByVal carrera As String, _
                ByVal plan As Short, ByVal generacion As Short, ByVal cadena As String, ByVal mensaje As String) As DataTable

            Dim DT As DataTable = Nothing
            Dim sqlconexion As New SqlConnection(cadena)
            Dim Ad As New SqlDataAdapter("RegresaMateriaKardex_x_ClaveUnica", sqlconexion)
            Ad.SelectCommand.CommandType = CommandType.StoredProcedure
            Ad.SelectCommand.Parameters.Add("@clave_unica", SqlDbType.Int, 7).Value = clave_unica
            Ad.SelectCommand.Parameters.Add("@clave_materia", SqlDbType.Int, 5).Value = clave_materia
            Ad.SelectCommand.Parameters.Add("@carrera", SqlDbType.Char, 3).Value = carrera
            Ad.SelectCommand.Parameters.Add("@plan", SqlDbType.Int, 4).Value = plan
            Ad.SelectCommand.Parameters.Add("@generacion", SqlDbType.Int, 4).Value = generacion
            Try
                sqlconexion.Open()
                DT = New DataTable
                Ad.Fill(DT)
            Catch ex As Exception
                DT = Nothing
            Finally
                sqlconexion.Close()
                Ad.Dispose()
            End Try
            Return DT
        End Function

        ''' <summary>
        ''' What the kardex insertion of one student's subject needs: Calificaciones, the exams of
        ''' the subject the student already has in earlier cycles; calificacion, the grade of exam
        ''' type examen in this cycle (0 if none or not numeric); numero_faltas, the student's
        ''' absences in DT_Faltas. x_materia_kardex counts the subjects seen and contador_promedios
        ''' adds numero_promedios. On error the values are left as they were.
        ''' </summary>
        Public Sub Regresa_Datos_Necesarios_Kardex(ByVal clave_unica As String, ByVal clave_materia As String, ByVal ciclo As String, _
                ByVal periodo As String, ByVal cadena As String, ByVal numero_promedios As Short, ByVal carrera As String, ByVal plan As Short, _
                ByRef Calificaciones As Short, ByRef calificacion As Short, ByVal redondear As Boolean, ByVal parcialesxmateria As Short, _
                ByVal generacion As Short, ByRef numero_faltas As Short, ByVal DT_Faltas As DataTable, ByRef x_materia_kardex As Short, _
                ByVal sumar_indice_examenes As Short, ByVal tipo_examen As TIPOSEXAMEN_MEDICINA, ByRef examen As Short, _
                ByRef contador_promedios As Short)

            Dim DT As DataTable = RegresaMateriaKardex_x_ClaveUnica_BD(clave_unica, clave_materia, carrera, plan, generacion, cadena, "")
            If DT Is Nothing Then Return

            Calificaciones = 0
            calificacion = 0
            For Each fila As DataRow In DT.Rows
                If CStr(fila("clave_ciclo_escolar")).Trim = ciclo.Trim AndAlso CStr(fila("periodo")).Trim = periodo.Trim Then
                    If CInt(fila("clave_tipo_examen")) = examen AndAlso IsNumeric(fila("calificacion")) Then
                        calificacion = CShort(IIf(redondear, Math.Round(CDbl(fila("calificacion")), MidpointRounding.AwayFromZero), Int(CDbl(fila("calificacion")))))
                    End If
                Else
                    Calificaciones += 1
                End If
            Next

            numero_faltas = 0
            If Not DT_Faltas Is Nothing Then
                For Each fila As DataRow In DT_Faltas.Rows
                    If CStr(fila("clave_unica")) = clave_unica AndAlso Not fila("faltas") Is DBNull.Value Then
                        numero_faltas += CShort(fila("faltas"))
                    End If
                Next
            End If

            x_materia_kardex += 1
            contador_promedios += numero_promedios
        End Sub

        ''' <summary>
        ''' "" when the ordinary exam's application date falls on no other exam of the group;
        ''' otherwise the message naming the exams it falls on (or the error).
        ''' </summary>
        Public Function Valida_Fechas_vs_Otros_Examenes_Ordinario(ByVal clave_materia As String, ByVal clave_grupo As String, _
                ByVal rpe As String, ByVal ciclo As String, ByVal periodo As String, ByVal fecha_entrega As String, _
                ByVal fecha_aplicacion As String, ByVal sqlconexion As SqlConnection, ByVal facultad As String, _
                ByVal tipo_examen As Short, ByVal validar As Boolean) As String

            If Not validar Then Return ""
            Return Valida_Fechas_Otros_Examenes_BD(clave_materia, clave_grupo, rpe, ciclo, periodo, fecha_aplicacion, sqlconexion, tipo_examen, 1, 0)
        End Function

        ''' <summary>
        ''' "" when the partial exam's application date falls on no other exam of the group;
        ''' otherwise the message naming the exams it falls on (or the error).
        ''' </summary>
        Public Function Valida_Fechas_vs_Otros_Examenes_Parciales(ByVal clave_materia As String, ByVal clave_grupo As String, _
                ByVal rpe As String, ByVal ciclo As String, ByVal periodo As String, ByVal fecha_entrega As String, _
                ByVal fecha_aplicacion As String, ByVal sqlconexion As SqlConnection, ByVal facultad As String, _
                ByVal tipo_examen As Short, ByVal parcialesxmateria As Short, ByVal validar As Boolean) As String

            If Not validar Then Return ""
            Return Valida_Fechas_Otros_Examenes_BD(clave_materia, clave_grupo, rpe, ciclo, periodo, fecha_aplicacion, sqlconexion, tipo_examen, 0, parcialesxmateria)
        End Function

        Private Function Valida_Fechas_Otros_Examenes_BD(ByVal clave_materia As String, ByVal clave_grupo As String, _
                ByVal rpe As String, ByVal ciclo As String, ByVal periodo As String, ByVal fecha_aplicacion As String, _
                ByVal sqlconexion As SqlConnection, ByVal tipo_examen As Short, ByVal ordinario As Short, _
                ByVal parcialesxmateria As Short) As String

            Dim mensaje As String = ""
            Dim DT As New DataTable
            Dim Ad As New SqlDataAdapter("Valida_Fechas_Otros_Examenes", sqlconexion)
            Ad.SelectCommand.CommandType = CommandType.StoredProcedure
            Ad.SelectCommand.Parameters.Add("@clave_materia", SqlDbType.Int, 5).Value = clave_materia
            Ad.SelectCommand.Parameters.Add("@grupo", SqlDbType.Char, 3).Value = clave_grupo
            Ad.SelectCommand.Parameters.Add("@rpe", SqlDbType.Int, 5).Value = rpe
            Ad.SelectCommand.Parameters.Add("@ciclo", SqlDbType.Char, 9).Value = ciclo
            Ad.SelectCommand.Parameters.Add("@periodo", SqlDbType.Char, 2).Value = periodo
            Ad.SelectCommand.Parameters.Add("@fecha_aplicacion", SqlDbType.DateTime).Value = CDate(fecha_aplicacion)
            Ad.SelectCommand.Parameters.Add("@tipo_examen", SqlDbType.Int, 2).Value = tipo_examen
            Ad.SelectCommand.Parameters.Add("@ordinario", SqlDbType.Int, 1).Value = ordinario
            Ad.SelectCommand.Parameters.Add("@parcialesxmateria", SqlDbType.Int, 2).Value = parcialesxmateria
            Try
                sqlconexion.Open()
                Ad.Fill(DT)
                For Each fila As DataRow In DT.Rows
                    mensaje &= IIf(mensaje = "", "", ", ") & CStr(fila("examen"))
                Next
                If mensaje <> "" Then
                    mensaje = "La fecha de aplicación del examen coincide con la de otro examen del grupo: " & mensaje & "."
                End If
            Catch ex As Exception
                mensaje = ex.Message
            Finally
                sqlconexion.Close()
                Ad.Dispose()
            End Try
            Return mensaje
        End Function

        ''' <summary>
        ''' Of the students in DS.Tables(0) (clave_unica, clave_materia, calificacion), those whose
        ''' group of the previous period has weightings registered, as their DataRows; the others
        ''' are named in mensaje_bloquear. parametros_out is "" on success and holds the error
        ''' otherwise (also in mensaje).
        ''' </summary>
        Public Function Crea_lPonderaciones_Grupos_Periodo_Anterior(ByVal DS As DataSet, ByRef mensaje As String, ByVal facultad As String, _
                ByVal tipo_examen As Short, ByVal ponderar As Boolean, ByRef mensaje_bloquear As String, ByVal captura As String, _
                ByVal clave_grado As String, ByRef parametros_out As String) As ArrayList

            Dim lista As New ArrayList
            parametros_out = ""
            If DS Is Nothing OrElse DS.Tables.Count = 0 Then Return lista
            Dim sqlconexion As New SqlConnection(Global.CapturaCalificaciones.My.Settings.conexion)
            Dim Ad As New SqlDataAdapter("Consulta_Ponderacion_Grupo_Anterior", sqlconexion)
            Ad.SelectCommand.CommandType = CommandType.StoredProcedure
            Ad.SelectCommand.Parameters.Add("@clave_unica", SqlDbType.Int, 7)
            Ad.SelectCommand.Parameters.Add("@clave_materia", SqlDbType.Int, 5)
            Try
                sqlconexion.Open()
                For Each fila As DataRow In DS.Tables(0).Rows
                    Dim DT As New DataTable
                    Ad.SelectCommand.Parameters("@clave_unica").Value = fila("clave_unica")
                    Ad.SelectCommand.Parameters("@clave_materia").Value = fila("clave_materia")
                    Ad.Fill(DT)
                    If DT.Rows.Count > 0 Then
                        lista.Add(fila)
                    Else
                        mensaje_bloquear &= IIf(mensaje_bloquear = "", "", ", ") & CStr(fila("clave_unica"))
                    End If
                Next
            Catch ex As Exception
                mensaje = ex.Message
                parametros_out = ex.Message
                lista.Clear()
            Finally
                sqlconexion.Close()
                Ad.Dispose()
            End Try
            Return lista
        End Function

        ''' <summary>
        ''' The group's weightings by partial for the kardex subject clave_materia_kardex, as six
        ''' tables (layout in the procedure Consulta_PonderacionesxParcial): 0 numero_parcial,
        ''' ponderacion, es_fraccion, with a single row 0 when none is registered. Nothing on error,
        ''' with the reason in mensaje.
        ''' </summary>
        Public Function Consulta_PonderacionesxParcial_BD(ByVal ciclo As String, ByVal periodo As String, ByVal clave_grupo As String, _
                ByVal clave_materia As String, ByVal rpe As String, ByRef mensaje As String, ByVal clave_materia_kardex As String, _
                ByVal cadena As String) As DataSet

            Dim DS As DataSet = Nothing
            Dim sqlconexion As New SqlConnection(cadena)
            Dim Ad As New SqlDataAdapter("Consulta_PonderacionesxParcial", sqlconexion)
            Ad.SelectCommand.CommandType = CommandType.StoredProcedure
            Ad.SelectCommand.Parameters.Add("@ciclo", SqlDbType.Char, 9).Value = ciclo
            Ad.SelectCommand.Parameters.Add("@periodo", SqlDbType.Char, 2).Value = periodo
            Ad.SelectCommand.Parameters.Add("@grupo", SqlDbType.Char, 3).Value = clave_grupo
            Ad.SelectCommand.Parameters.Add("@clave_materia", SqlDbType.Int, 5).Value = clave_materia
            Ad.SelectCommand.Parameters.Add("@rpe", SqlDbType.Int, 5).Value = rpe
            Ad.SelectCommand.Parameters.Add("@clave_materia_kardex", SqlDbType.Int, 5).Value = clave_materia_kardex
            Try
                sqlconexion.Open()
                DS = New DataSet
                Ad.Fill(DS)
            Catch ex As Exception
                mensaje = ex.Message
                DS = Nothing
            Finally
                sqlconexion.Close()
                Ad.Dispose()
            End Try
            Return DS
        End Function

    End Class

End Namespace
