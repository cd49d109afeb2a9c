Namespace Global.ComunesCalif

    Partial Public Class Comunes

        ''' <summary>School cycle the screen works on (setCiclo).</summary>
        Private clave_ciclo_escolar As String = ""

        Public Sub setCiclo(ByVal ciclo As String)
            clave_ciclo_escolar = ciclo
        End Sub

#Region "DERECHO"
        ''' <summary>
        ''' Derecho's careers with a 2019 plan or later: their ordinary exam is calculated from the
        ''' partials.
        ''' </summary>
        Public Function ValidaCarreras_DERECHO_2019(ByVal plan As Short, ByVal carrera As String) As Boolean
            Return plan >= 2019
        End Function

        ''' <summary>
        ''' True when the subject is one of the one-exam subjects (column clave_materia of DT).
        ''' "0478" and "478" are the same key. A Nothing table gives False.
        ''' </summary>
        Public Function ValidaMateriasExcepciones_DERECHO_2019(ByVal DT As DataTable, ByVal clave_materia As String) As Boolean
            If Not DT Is Nothing Then
                For i As Integer = 0 To DT.Rows.Count - 1
                    If Misma_Clave(DT.Rows(i).Item("clave_materia"), clave_materia) Then
                        Return True
                    End If
                Next
            End If
            Return False
        End Function

        ''' <summary>
        ''' From the partials table (clave_unica, clave_tipo_examen 8 = partial, calificacion): n1 is
        ''' the student's partials, n2 those with a numeric grade and suma the sum of those grades.
        ''' </summary>
        Public Sub Busca_DatosParciales_DERECHOxClaveUnica(ByVal DT As DataTable, ByVal clave_unica As String, ByRef suma As Double, ByRef n1 As Short, ByRef n2 As Short)
            suma = 0
            n1 = 0
            n2 = 0
            If DT Is Nothing Then Return
            For i As Integer = 0 To DT.Rows.Count - 1
                If CStr(DT.Rows(i).Item("clave_unica")).Trim = clave_unica.Trim AndAlso CInt(DT.Rows(i).Item("clave_tipo_examen")) = 8 Then
                    n1 += 1
                    Dim cal As Double
                    If Es_Numero(DT.Rows(i).Item("calificacion"), cal) Then
                        n2 += 1
                        suma += cal
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Modality of a Derecho ordinary grade. With every partial (completo) it follows the grade
        ''' (Regresa_TipoSDxCalificacion); without them a passing grade cannot stay in the ordinary
        ''' exam and goes as extraordinary (EE).
        ''' </summary>
        Public Function Regresa_Modalidad_SD_DERECHO(ByVal calificacion As String, ByVal completo As Boolean, ByVal plan As Short, ByVal parciales As Short, ByVal calificacion2 As String) As String
            Dim tipo As String = Regresa_TipoSDxCalificacion(calificacion, Nothing)
            If Not completo AndAlso tipo = Regresa_CadenaTipoSD(1) Then
                Return Regresa_CadenaTipoSD(2)
            End If
            Return tipo
        End Function
#End Region

#Region "TIPO_SD"
        ''' <summary>
        ''' SD type (reg_adm) of a grade, the exam it leads to, as Global.CapturaCalificaciones.Compartida.Regresa_Examen_x_Calificacion:
        ''' 6 or more and AC go to EO, 5 up to 6 to EE, below 5, NP and NA to ET. SD means repeating
        ''' the subject (RM), and a blank grade has none (NA). A registered id_modalidad_sd, when
        ''' given, wins.
        ''' </summary>
        Public Function Regresa_TipoSDxCalificacion(ByVal calificacion As String, Optional ByVal id_modalidad_sd As Object = Nothing) As String
            If Not id_modalidad_sd Is Nothing Then
                Return Regresa_CadenaTipoSD(id_modalidad_sd)
            End If
            If calificacion Is Nothing OrElse calificacion.Trim = "" Then
                Return Regresa_CadenaTipoSD(5)
            ElseIf calificacion.Trim.ToUpper = "SD" Then
                Return Regresa_CadenaTipoSD(4)
            End If
            Select Case Global.CapturaCalificaciones.Compartida.Regresa_Examen_x_Calificacion(calificacion.Trim.ToUpper, "", "", "", "", "", "", 0, "", 0, Nothing, False)
                Case "E"c
                    Return Regresa_CadenaTipoSD(2)
                Case "T"c
                    Return Regresa_CadenaTipoSD(3)
                Case Else
                    Return Regresa_CadenaTipoSD(1)
            End Select
        End Function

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
#End Region

#Region "CALIFICACIONES"
        ''' <summary>False for a grid without absence columns: Laboratorio's, with the grade in column 3.</summary>
        Public Captura_Con_Faltas As Boolean = True

        ''' <summary>
        ''' Grid layout of FCapturaCalificaciones: in partial capture grades are in even columns and
        ''' absences in odd ones; ordinary capture and Laboratorio's grid have no absence columns.
        ''' </summary>
        Public Function Es_Faltas(ByVal col As Short, ByVal ordinario As Boolean) As Boolean
            Return Captura_Con_Faltas AndAlso Not ordinario AndAlso col Mod 2 = 1
        End Function

        ''' <summary>True in partial capture, where SD is a grade like any other.</summary>
        Public Function Es_Parcial(ByVal ordinario As Boolean) As Boolean
            Return Not ordinario
        End Function

        ''' <summary>
        ''' A typed grade as stored: 0 to 10 with one decimal, two integer digits for the web
        ''' ("8.5" gives "08.5", "10" gives "10.0"); SD, NP, AC and NA in capitals. Anything else is
        ''' rejected with "-1".
        ''' </summary>
        Public Function Formatear_Calificacion_WEB(ByVal calificacion As String, ByVal facultad As String, ByVal obj_tipo_examen As TIPOSEXAMEN_MEDICINA, ByVal ordinario As Boolean, ByVal web As Boolean) As String
            If calificacion Is Nothing Then Return "-1"
            Dim texto As String = calificacion.Trim.ToUpper
            Select Case texto
                Case "SD", "NP", "AC", "NA"
                    Return texto
            End Select
            Dim valor As Double
            If Not Validar_Calificacion_Numerica(texto) OrElse Not Es_Numero(texto, valor) OrElse valor > 10 Then
                Return "-1"
            End If
            Return valor.ToString(IIf(web, "00.0", "0.0"), Globalization.CultureInfo.InvariantCulture)
        End Function

        Public Function Validar_Calificacion_Numerica(ByVal calificacion As String) As Boolean
            Try

                ' Only the characters are checked, not the format. An empty string returns True. A
                ' null string throws on Length and returns False from the Catch.
                For i As Int16 = 0 To calificacion.Length - 1
                    If Not Char.IsDigit(calificacion(i)) AndAlso CStr(calificacion(i)) <> "." Then
                        Return False
                    End If
                Next

            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Fills the student's partial grade and absence columns of renglon ("parcial" and "faltas"
        ''' with the partial number, where the grid has them) from the partials table (clave_unica,
        ''' clave_tipo_examen 8, numero_parcial, calificacion, faltas), and starts the sum and
        ''' counters as Busca_DatosParciales_DERECHOxClaveUnica. existen_calificaciones tells
        ''' whether the exam being captured (any partial in ordinary capture) already has grades.
        ''' </summary>
        Public Function Busca_Faltas_Calificaciones_ParcialesxClaveUnica2(ByVal DT As DataTable, ByVal clave_unica As String, ByVal renglon As DataRow, ByVal obj_tipo_examen As TIPOSEXAMEN_MEDICINA, _
                ByRef existen_calificaciones As Boolean, ByRef suma_calificacion_parciales As Double, ByRef contadorParciales As Short, ByRef parcialesDerecho As Short, _
                ByVal facultad As String, ByVal ordinario As Boolean, Optional ByVal num_examenes As Short = 0, Optional ByVal clave_materia As String = "", _
                Optional ByVal clavePlanEstudios As Short = 0, Optional ByVal claveCarrera As String = "") As DataRow

            Busca_DatosParciales_DERECHOxClaveUnica(DT, clave_unica, suma_calificacion_parciales, contadorParciales, parcialesDerecho)
            If DT Is Nothing Then Return renglon
            For i As Integer = 0 To DT.Rows.Count - 1
                Dim row As DataRow = DT.Rows(i)
                If CStr(row.Item("clave_unica")).Trim = clave_unica.Trim AndAlso CInt(row.Item("clave_tipo_examen")) = 8 Then
                    Dim parcial As String = CStr(row.Item("numero_parcial"))
                    If renglon.Table.Columns.Contains("parcial" & parcial) Then renglon("parcial" & parcial) = row.Item("calificacion")
                    If renglon.Table.Columns.Contains("faltas" & parcial) AndAlso DT.Columns.Contains("faltas") Then renglon("faltas" & parcial) = row.Item("faltas")
                    If Not row.Item("calificacion") Is DBNull.Value AndAlso CStr(row.Item("calificacion")).Trim <> "" _
                            AndAlso (ordinario OrElse CInt(parcial) = obj_tipo_examen) Then
                        existen_calificaciones = True
                    End If
                End If
            Next
            Return renglon
        End Function

        ''' <summary>
        ''' From the kardex table (clave_unica, clave_materia, clave_tipo_examen, calificacion) for
        ''' the student's subject keys in lclave (all when empty): existe_reprobada when an
        ''' ordinary grade leads to another exam, existen_extra and the grade returned when an
        ''' extraordinary (type 2) grade is there; "" otherwise.
        ''' </summary>
        Public Function Busca_Calif_Kardex_Extra_ClaveUnica(ByVal DT As DataTable, ByRef existen_extra As Boolean, ByRef existe_reprobada As Boolean, ByVal calificacion As Double, _
                ByVal num_parcial As Short, ByVal facultad As String, ByVal parcialesxmateria As Short, ByVal matricula As Short, ByVal lclave As ArrayList, ByVal modalidad As String, _
                ByVal clave_unica As String, ByVal plan As Short, ByVal carrera As String, ByVal generacion As Short) As String
            Dim extra As String = ""
            If DT Is Nothing Then Return extra
            For i As Integer = 0 To DT.Rows.Count - 1
                Dim row As DataRow = DT.Rows(i)
                If CStr(row.Item("clave_unica")).Trim <> clave_unica.Trim Then Continue For
                If Not lclave Is Nothing AndAlso lclave.Count > 0 AndAlso Not lclave.Cast(Of Object).Any(Function(c) Misma_Clave(c, row.Item("clave_materia"))) Then Continue For
                Dim cal As String = IIf(row.Item("calificacion") Is DBNull.Value, "", CStr(row.Item("calificacion")).Trim)
                Select Case CInt(row.Item("clave_tipo_examen"))
                    Case Global.CapturaCalificaciones.Compartida.EXAMENES.ORD
                        If Global.CapturaCalificaciones.Compartida.Regresa_Examen_x_Calificacion(cal, clave_unica, "", "", "", "", "", plan, carrera, generacion, Nothing, True) <> "O"c Then
                            existe_reprobada = True
                        End If
                    Case Global.CapturaCalificaciones.Compartida.EXAMENES.EXTRA
                        existen_extra = True
                        extra = cal
                End Select
            Next
            Return extra
        End Function
#End Region

#Region "MATERIAS"
        ''' <summary>
        ''' Social-service level of the subject from the first cell of DT, which is empty for other
        ''' subjects (level 0). False when the table is missing or the level is not a number.
        ''' </summary>
        Public Function Regresa_NivelServicioSocial(ByVal DT As DataTable, ByRef nivel_servicio_social As Short) As Boolean
            If DT Is Nothing Then Return False
            nivel_servicio_social = 0
            If DT.Rows.Count > 0 Then
                If Not IsNumeric(DT.Rows(0).Item(0)) Then Return False
                nivel_servicio_social = CShort(DT.Rows(0).Item(0))
            End If
            Return True
        End Function

        ''' <summary>
        ''' SI_HAY when the subject has partials and table 1 of the group's data holds partial
        ''' (type 8) rows.
        ''' </summary>
        Public Function Regresa_HayParciales(ByVal DS As DataSet, ByVal parcialesxmateria As Short) As HAY_PARCIALES
            If parcialesxmateria > 0 AndAlso Not DS Is Nothing AndAlso DS.Tables.Count > 1 Then
                For Each row As DataRow In DS.Tables(1).Rows
                    If CInt(row.Item("clave_tipo_examen")) = 8 Then Return HAY_PARCIALES.SI_HAY
                Next
            End If
            Return HAY_PARCIALES.NO_HAY
        End Function

        ''' <summary>
        ''' Key of the subject in the student's plan of studies (DT_plan, column clave_materia): the
        ''' subject itself, or else the enrolment's clave_materia_insertar (an equivalent or optional
        ''' subject); "" when neither is in the plan.
        ''' </summary>
        Public Function RegresaMateriaPlanEstudios(ByVal clave_materia As String, ByVal inscripcion As DataRow, ByVal DT_plan As DataTable) As String
            If DT_plan Is Nothing Then Return ""
            Dim claves As New ArrayList From {clave_materia}
            If Not inscripcion Is Nothing AndAlso inscripcion.Table.Columns.Contains("clave_materia_insertar") Then claves.Add(inscripcion.Item("clave_materia_insertar"))
            For Each clave As Object In claves
                For Each row As DataRow In DT_plan.Rows
                    If Misma_Clave(row.Item("clave_materia"), clave) Then Return CStr(row.Item("clave_materia")).Trim
                Next
            Next
            Return ""
        End Function

        ''' <summary>
        ''' Checks the kardex subject's registered weighting (Tables(0): numero_parcial, ponderacion,
        ''' es_fraccion) and lists in num_parciales the partials it weighs. Manual weights must add
        ''' up to 100%, as Compartida.Valida_100_Porciento; "" when it is valid.
        ''' </summary>
        Public Function ValidarPonderacionxNumeroParciales(ByVal DS As DataSet, ByVal num_parciales As ArrayList) As String
            If DS Is Nothing OrElse DS.Tables.Count = 0 OrElse DS.Tables(0).Rows.Count = 0 OrElse DS.Tables(0).Rows(0).Item(0) = 0 Then
                Return "No fué encontrada la ponderación registrada."
            End If
            Dim total As Integer = 0
            Dim fraccion As Boolean = False
            num_parciales.Clear()
            For Each row As DataRow In DS.Tables(0).Rows
                If CInt(row.Item("ponderacion")) <> 0 Then
                    num_parciales.Add(CShort(row.Item("numero_parcial")))
                    If CInt(row.Item("es_fraccion")) = 1 Then fraccion = True
                    total += CInt(row.Item("ponderacion"))
                End If
            Next
            If fraccion Then Return ""
            If total > 100 Then
                Return "La suma del total de las ponderaciones no puede exceder el 100%."
            ElseIf total < 100 Then
                Return "La suma de del total de las ponderaciones no puede ser menos de 100%."
            End If
            Return ""
        End Function
#End Region

#Region "FECHAS"
        ''' <summary>
        ''' "" when the date falls within the cycle's dates (rows clave_ciclo_escolar, periodo,
        ''' fecha_inicio, fecha_fin of Regresa_CiclosEscolares_BD); otherwise the message for the
        ''' date named in texto. Without the table there is nothing to check against.
        ''' </summary>
        Public Function Valida_Fecha(ByVal fecha As Date, ByVal DT As DataTable, ByVal ciclo As String, ByVal periodo As String, ByVal texto As String) As String
            If DT Is Nothing Then Return ""
            For Each row As DataRow In DT.Rows
                If CStr(row.Item("clave_ciclo_escolar")).Trim = ciclo.Trim AndAlso CStr(row.Item("periodo")).Trim = periodo.Trim Then
                    If fecha.Date >= CDate(row.Item("fecha_inicio")).Date AndAlso fecha.Date <= CDate(row.Item("fecha_fin")).Date Then
                        Return ""
                    End If
                    Return "La fecha seleccionada está fuera del ciclo escolar " & ciclo & " " & periodo & " (del " & CDate(row.Item("fecha_inicio")).ToShortDateString & " al " & CDate(row.Item("fecha_fin")).ToShortDateString & "), favor de verificar la FECHA DE" & texto
                End If
            Next
            Return "No se encontraron las fechas del ciclo escolar " & ciclo & " " & periodo & ", no es posible validar la FECHA DE" & texto
        End Function

        ''' <summary>"" when the first date is not after the second; otherwise the message.</summary>
        Public Function Compara_Fecha(ByVal fecha1 As Date, ByVal texto1 As String, ByVal fecha2 As Date, ByVal texto2 As String) As String
            If fecha1.Date > fecha2.Date Then
                Return "La FECHA DE" & texto2 & "no puede ser anterior a la FECHA DE" & texto1.TrimEnd & "."
            End If
            Return ""
        End Function
#End Region

        ''' <summary>Two subject keys are the same when equal as text or as numbers ("0478" = "478").</summary>
        Private Function Misma_Clave(ByVal clave1 As Object, ByVal clave2 As Object) As Boolean
            If clave1 Is Nothing OrElse clave2 Is Nothing OrElse clave1 Is DBNull.Value OrElse clave2 Is DBNull.Value Then Return False
            If IsNumeric(clave1) AndAlso IsNumeric(clave2) Then Return CDbl(clave1) = CDbl(clave2)
            Return CStr(clave1).Trim = CStr(clave2).Trim
        End Function

        ''' <summary>A grade that is a number ("." decimals), in valor.</summary>
        Private Function Es_Numero(ByVal calificacion As Object, ByRef valor As Double) As Boolean
            If calificacion Is Nothing OrElse calificacion Is DBNull.Value Then Return False
            Return Double.TryParse(CStr(calificacion).Trim, Globalization.NumberStyles.AllowDecimalPoint, Globalization.CultureInfo.InvariantCulture, valor)
        End Function

    End Class

End Namespace
