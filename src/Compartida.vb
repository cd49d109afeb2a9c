' Shared helpers for a grade-capture screen. They turn grid cells into per-student grade snapshots
' and decide which extraordinario and titulo records to erase after a grade changes. They also
' check acta numbers, exam receipts, weightings and publication state, and wrap SQL Server stored
' procedures. Data usually flows from DataGridView rows into a CALXALUMNO list built by
' Crea_Lista_Inicial2, is compared back against the grid by Cambio_DatoxAlumno, and is finally
' written by the *_BD calls. Database helpers either open and close the SqlConnection they
' receive, which must therefore be closed on entry, or build their own from a connection string.
' Many read a status code from the first cell of the first returned row.
Imports System.Data.SqlClient

Module Compartida

#Region "VARIABLES"

    Public Const SUPERVISORESCOLAR As String = "supervisorescolar"
    ''' <summary>
    ''' Besides being message text, this phrase works as a stop marker for Insertar_Tb_Error: once
    ''' the error box contains it, no further lines are appended.
    ''' </summary>
    Public Const TEXTO_NO_PONDERACION As String = "las calificaciones de este grupo se ponderarán hasta el siguiente periodo"
    Public Const ARTICULO_14 As String = "Artículo 14. Para tener derecho a calificación o a presentar cualquier tipo de evaluación con excepción de lo " & _
        "señalado en las fracciones VI y VII del Artículo 12, las alumnas y alumnos deberán cumplir con los siguientes requisitos generales:" & vbCrLf & vbCrLf & _
        "INCISO V: Estar al corriente en las obligaciones  administrativas que le impongan las disposiciones generales y normativa universitaria."
    Public Const REGLAMENTO As String = "Reglamento de evaluación al aprendizaje JALVIVIO"

    ''' <summary>
    ''' Value type holding one student's grade record with its exam type, plan, career, generation
    ''' and two dates kept as text. Being a Structure, assigning it to another variable copies every
    ''' field rather than sharing one instance.
    ''' </summary>
    Public Structure RESPALDO_CALIFICACIONES
        Public clave_unica As String
        Public calificacion As String
        Public clave_tipo_examen As Short
        Public clave_carrera As String
        Public clave_plan_estudios As String
        Public generacion As Short
        Public fecha_aplicacion_examen As String
        Public fecha_entrega_calificaciones As String

        Public Sub New(ByVal clave_unica As String, ByVal calificacion As String, _
                ByVal clave_tipo_examen As Short, ByVal clave_carrera As String, _
                ByVal clave_plan_estudios As String, ByVal generacion As Short, _
                ByVal fecha_aplicacion_examen As String, ByVal fecha_entrega_calificaciones As String)
            Me.clave_unica = clave_unica
            Me.calificacion = calificacion
            Me.clave_tipo_examen = clave_tipo_examen
            Me.clave_carrera = clave_carrera
            Me.clave_plan_estudios = clave_plan_estudios
            Me.generacion = generacion
            Me.fecha_aplicacion_examen = fecha_aplicacion_examen
            Me.fecha_entrega_calificaciones = fecha_entrega_calificaciones
        End Sub
    End Structure

#End Region

#Region "LOGICA"

#Region "Tipos Examenes"
    ''' <summary>
    ''' Per-type exam counters. Inside a Structure, Dim fields are public, which is what lets
    ''' Incrementa_Examenes update them. Being a value type, a copy passed ByVal must be returned
    ''' for the changes to survive.
    ''' </summary>
    Public Structure N_EXAMENES
        Dim ordinarios As Short
        Dim extras As Short
        Dim titulos As Short
        Dim regularizaciones As Short

        Public Sub New(ByVal ord As Short, ByVal ext As Short, ByVal tit As Short, _
                       ByVal reg As Short)
            Me.ordinarios = ord
            Me.extras = ext
            Me.titulos = tit
            Me.regularizaciones = reg
        End Sub
    End Structure
#End Region

#Region "CONCENTRADO"


#Region "CLASES"
    ''' <summary>
    ''' Snapshot of one student's grades taken from the grid before editing. Each grade is paired
    ''' with an ra_ companion read from the next grid column. Inserta_Lista_Calificaciones_Inicial
    ''' creates and refreshes these objects, and Cambio_DatoxAlumno compares the calificacion field
    ''' against the live grid to detect edits.
    ''' </summary>
    Public Class CALXALUMNO
        Public clave_unica As String
        Public calificacion As String
        Public falta As Short
        Public ra_calificacion As String
        Public prom_par As String
        Public ra_prom_par As String
        Public parc_ord As String
        Public ra_parc_ord As String

        Public Sub New(ByVal clave_unica As String, ByVal calificacion As String, _
              ByVal falta As Short, ByVal ra_calificacion As String, ByVal prom_par As String, _
              ByVal ra_prom_par As String, ByVal parc_ord As String, ByVal ra_parc_ord As String)
            Me.clave_unica = clave_unica
            Me.calificacion = calificacion
            Me.falta = falta
            Me.ra_calificacion = ra_calificacion
            Me.prom_par = prom_par
            Me.ra_prom_par = ra_prom_par
            Me.parc_ord = parc_ord
            Me.ra_parc_ord = ra_parc_ord
        End Sub
    End Class
#End Region

#Region "ENUMS"
    ''' <summary>
    ''' Exam types as received by Incrementa_Examenes. Values 1 to 4 line up one to one with
    ''' TEXAMEN, and 2 is also the clave_tipo_examen value that EstaReprobado_Extraordinario
    ''' searches the kardex for.
    ''' </summary>
    Public Enum EXAMENES
        ORD = 1
        EXTRA = 2
        TIT = 3
        REG = 4
    End Enum
#End Region

#End Region

    ''' <summary>
    ''' Same numbering as EXAMENES; Incrementa_Examenes translates an EXAMENES value into one of
    ''' these through its ByRef tmp_tipo_examen output.
    ''' </summary>
    Public Enum TEXAMEN
        ORDINARIO = 1
        EXTRA = 2
        TITULO = 3
        REGU = 4
    End Enum

#Region "Tipo_Calif Inf-Med"

    ''' <summary>
    ''' Only LITER is numbered explicitly (0), so NUMER is 1 and NODEF is 2 by implicit numbering.
    ''' </summary>
    Public Enum TIPO_CALIF
        LITER = 0
        NUMER
        NODEF
    End Enum

#End Region

    ''' <summary>
    ''' Choices for a group that still has unpublished grades. ValidarCasosGrupoNoPublicado acts
    ''' only on MOSTRAR_GUARDAR, which copies them into the grid, and ELIMINAR_CAPTURAR, which
    ''' deletes them. It returns False for NADA and CANCELAR.
    ''' </summary>
    Public Enum OPCION_CALIFICACION_NO_PUBLICADA
        NADA
        MOSTRAR_GUARDAR
        ELIMINAR_CAPTURAR
        CANCELAR
    End Enum

#Region "FUNCIONES"

#Region "Valida_Calificacion_Inf-Med"

    ''' <summary>
    ''' NUMERICO - ESPECIAL
    ''' </summary>
    Friend Function Valida_Num_Oportunidad(ByVal tmp_num_ordinarios As Short, ByVal tmp_num_extras As Short, _
                  ByVal tmp_num_titulos As Short, ByVal tmp_num_regus As Short, _
                  ByVal es_regu As Boolean, ByVal obj_tipo_examen As Short) As Short
        ' Results 0, 1 and 2 mirror a count; every other case yields 3. With es_regu only the
        ' regularization count matters: 1 regu gives 1, 3 regus give 3. Otherwise only exam types
        ' 4, 5 and 6 are considered, and there the ordinarios count decides. The extras/titulos
        ' clause holds whenever either count is zero or more. Example: type 5 with 2 ordinarios
        ' gives 2, type 5 with 4 ordinarios gives 3, and type 1 gives 3 whatever the counts.
        If es_regu Then
            If tmp_num_regus = 0 Then
                Return 0
            ElseIf tmp_num_regus = 1 Then
                Return 1
            ElseIf tmp_num_regus = 2 Then
                Return 2
            End If
        Else
            If obj_tipo_examen = 4 OrElse obj_tipo_examen = 5 OrElse obj_tipo_examen = 6 Then
                If tmp_num_ordinarios = 0 AndAlso (tmp_num_extras >= 0 OrElse tmp_num_titulos >= 0) Then
                    Return 0
                ElseIf tmp_num_ordinarios = 1 AndAlso (tmp_num_extras >= 0 OrElse tmp_num_titulos >= 0) Then
                    Return 1
                ElseIf tmp_num_ordinarios = 2 AndAlso (tmp_num_extras >= 0 OrElse tmp_num_titulos >= 0) Then
                    Return 2
                End If
            End If
        End If

        Return 3

    End Function

    ''' <summary>
    ''' Maps grade text to a number for comparisons: NA, AC and NADA become -1, NP and SD become 0,
    ''' and any other text is parsed with CDbl. That throws InvalidCastException for non-numeric
    ''' text such as an empty string. The String parameter is reused to hold the result and
    ''' converted to Double on Return, so "7.5" comes back as 7.5.
    ''' </summary>
    Friend Function Valida_Calificacion(ByVal calificacion As String) As Double
        If calificacion.Trim = "NA" OrElse calificacion.Trim = "AC" OrElse calificacion.Trim = "NADA" Then
            calificacion = "-1.0"
        ElseIf calificacion.Trim = "NP" OrElse calificacion.Trim = "SD" Then
            calificacion = "0.0"
        Else
            calificacion = CDbl(calificacion.Trim)
        End If
        Return calificacion
    End Function
#End Region

#Region "Carga_Combos_Capturas"

#Region "Cargar Combos"
#End Region

#End Region

#Region "GENRAL_CAPTURAS_CALIFICACIONES"

#Region "Examenes"

    ''' <summary>
    ''' The counters travel two ways. The N_EXAMENES copy received ByVal is incremented and
    ''' returned, so callers must keep the return value, while the four ByRef Short counters and
    ''' tmp_tipo_examen change in place. An unknown tipo_examen such as 7 matches no Case and
    ''' returns the counts unchanged. Example: tipo_examen 2 raises extras and tmp_num_extras by one
    ''' and sets tmp_tipo_examen to TEXAMEN.EXTRA.
    ''' </summary>
    Friend Function Incrementa_Examenes(ByVal tipo_examen As Short, _
                 ByVal num_examenes As N_EXAMENES, _
                 ByRef tmp_tipo_examen As TEXAMEN, _
                 ByRef tmp_num_ordinarios As Short, ByRef tmp_num_extras As Short, _
                 ByRef tmp_num_titulos As Short, ByRef tmp_num_regus As Short) As N_EXAMENES

        Select Case tipo_examen
            Case EXAMENES.ORD
                num_examenes.ordinarios += 1
                tmp_tipo_examen = TEXAMEN.ORDINARIO
                tmp_num_ordinarios += 1
            Case EXAMENES.EXTRA
                num_examenes.extras += 1
                tmp_tipo_examen = TEXAMEN.EXTRA
                tmp_num_extras += 1
            Case EXAMENES.TIT
                num_examenes.titulos += 1
                tmp_tipo_examen = TEXAMEN.TITULO
                tmp_num_titulos += 1
            Case EXAMENES.REG
                num_examenes.regularizaciones += 1
                tmp_tipo_examen = TEXAMEN.REGU
                tmp_num_regus += 1
        End Select

        Return num_examenes

    End Function

    ''' <summary>
    ''' Takes the area from the first cell of the first row. A null or empty table gives
    ''' area_materia -1 and False, so callers can tell a missing area from a real one. A DBNull
    ''' first cell makes CInt throw to the caller.
    ''' </summary>
    Friend Function Regresa_Area(ByVal DT_Area As DataTable, ByRef area_materia As Integer) As Boolean
        If Not DT_Area Is Nothing AndAlso DT_Area.Rows.Count > 0 Then
            area_materia = CInt(DT_Area.Rows(0).Item(0))
            Return True
        Else
            area_materia = -1
            Return False
        End If
    End Function


    ''' <summary>
    ''' Decodes the image bytes stored in the logotipo column. Any failure, such as a DBNull cell, a
    ''' missing column or bytes that are not an image, is swallowed and yields Nothing, so callers
    ''' must check the result before drawing it.
    ''' </summary>
    Friend Function Carga_Imagen_Bitmap(ByVal foto_row As DataRow) As Bitmap
        Try

            Dim foto_B() As Byte
            foto_B = CType(foto_row.Item("logotipo"), Byte())
            ' The MemoryStream is not closed here; a Bitmap built from a stream needs that stream
            ' for its whole lifetime.
            Dim BM As New Bitmap(New System.IO.MemoryStream(foto_B))
            Return BM

        Catch ex As Exception
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Reads id_dependencia and logotipo from the facultad table; this row is what
    ''' Carga_Imagen_Bitmap later decodes. The table comes back only when it has rows. An empty
    ''' result returns Nothing silently, and a failure returns Nothing after a message box.
    ''' </summary>
    Friend Function Consulta_Facultad_FE(ByVal sqlconexion As SqlClient.SqlConnection) As DataTable
        Dim DT As New DataTable

        Dim CadenaSQL As String

        CadenaSQL = "select  id_dependencia, logotipo from facultad "

        Dim Ad As New SqlClient.SqlDataAdapter(CadenaSQL, sqlconexion)
        Ad.SelectCommand.CommandType = CommandType.Text


        Try

            ' The caller's connection must be closed on entry, because Open throws on an already
            ' open connection. The method closes it again before returning the table and in the
            ' final check on every other path.
            sqlconexion.Open()
            Ad.Fill(DT)

            If Not DT Is Nothing AndAlso DT.Rows.Count > 0 Then
                sqlconexion.Close()
                If Not Ad Is Nothing Then
                    Ad.Dispose()
                    Ad = Nothing
                End If

                Return DT

            End If

        Catch ex As Exception
            MessageBox.Show("Ocurrió un error al buscar la materia" & vbCrLf & ex.Message.ToString, _
                   "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        If sqlconexion.State = ConnectionState.Open Then sqlconexion.Close()
        Return Nothing

    End Function

    ''' <summary>
    ''' Returns the raw cell value, or a single space for DBNull, an empty string or any exception
    ''' such as a bad column index. Comparisons elsewhere, like Cambio_DatoxAlumno, trim both sides,
    ''' so this space and a stored blank compare equal.
    ''' </summary>
    Friend Function Regresa_Calificacion_Solo(ByVal obj As DataGridViewRow, ByVal col As Short) As String
        Try
            If obj.Cells(col).Value IsNot DBNull.Value AndAlso obj.Cells(col).Value <> "" Then
                Return obj.Cells(col).Value
            Else
                Return " "
            End If

        Catch ex As Exception
            Return " "
        End Try
    End Function

#End Region

#Region "Elimina_Calificacion_Extra_Titulo"

#Region "Borrar"
    ''' <summary>
    ''' Runs Elimina_Calificaciones_Extra_Titulo with the two flags chosen by Regresa_Examen_Borrar.
    ''' The success code depends on the case: 2 when only the extraordinario is erased, 3 when only
    ''' the titulo is, and either of those when both are. Any other code, no rows or an exception
    ''' returns False. [error] is set for the listed failure codes and for exceptions, but stays
    ''' untouched for unlisted codes.
    ''' </summary>
    Public Function Elimina_Calificaciones_Extra_Titulo_BD _
                (ByVal clave_unica As String, ByVal ciclo As String, ByVal periodo As String, _
                 ByVal clave_materia As String, ByVal clave_grupo As String, _
                 ByVal sqlconexion As SqlConnection, ByRef [error] As String, ByVal rpe As String, _
                 ByVal borrar_extra As Boolean, ByVal borrar_titulo As Boolean) As Boolean

        Dim Ad As New SqlClient.SqlDataAdapter("Elimina_Calificaciones_Extra_Titulo", sqlconexion)
        Dim DS As DataSet = Nothing

        Try
            Ad.SelectCommand.CommandType = CommandType.StoredProcedure
            Ad.SelectCommand.Parameters.Add("@clave_unica", SqlDbType.Int, 7)
            Ad.SelectCommand.Parameters("@clave_unica").Value = clave_unica
            Ad.SelectCommand.Parameters.Add("@clave_materia", SqlDbType.Int, 5)
            Ad.SelectCommand.Parameters("@clave_materia").Value = clave_materia
            Ad.SelectCommand.Parameters.Add("@grupo", SqlDbType.Char, 3)
            Ad.SelectCommand.Parameters("@grupo").Value = clave_grupo
            Ad.SelectCommand.Parameters.Add("@rpe", SqlDbType.Int, 5)
            Ad.SelectCommand.Parameters("@rpe").Value = rpe
            Ad.SelectCommand.Parameters.Add("@ciclo", SqlDbType.Char, 9)
            Ad.SelectCommand.Parameters("@ciclo").Value = ciclo
            Ad.SelectCommand.Parameters.Add("@periodo", SqlDbType.Char, 2)
            Ad.SelectCommand.Parameters("@periodo").Value = periodo
            Ad.SelectCommand.Parameters.Add("@borrar_extra", SqlDbType.Int, 1)
            ' IIf turns each Boolean into the integer the procedure expects, so True goes out as 1
            ' and False as 0.
            Ad.SelectCommand.Parameters("@borrar_extra").Value = IIf(borrar_extra = True, 1, 0)
            Ad.SelectCommand.Parameters.Add("@borrar_titulo", SqlDbType.Int, 1)
            Ad.SelectCommand.Parameters("@borrar_titulo").Value = IIf(borrar_titulo = True, 1, 0)

            ' The connection is opened explicitly and closed right after Fill. If an exception
            ' occurs first, the state check after the Try closes it instead.
            sqlconexion.Open()
            DS = New DataSet
            Ad.Fill(DS)
            Ad.Dispose()
            sqlconexion.Close()

            If Not DS Is Nothing AndAlso DS.Tables.Count > 0 AndAlso DS.Tables(0).Rows.Count > 0 Then
                If borrar_extra = True AndAlso borrar_titulo = False Then
                    If DS.Tables(0).Rows(0).Item(0) = 2 Then
                        Return True
                    ElseIf DS.Tables(0).Rows(0).Item(0) = -2 OrElse DS.Tables(0).Rows(0).Item(0) = -1 Then
                        [error] = "Ocurriò un error al borrar el EXTRAORDINARIO"
                        Return False
                    End If
                ElseIf borrar_extra = False AndAlso borrar_titulo = True Then
                    If DS.Tables(0).Rows(0).Item(0) = 3 Then
                        Return True
                    ElseIf DS.Tables(0).Rows(0).Item(0) = -3 OrElse DS.Tables(0).Rows(0).Item(0) = -1 Then
                        [error] = "Ocurriò un error al borrar el TITULO"
                        Return False
                    End If
                ElseIf borrar_extra = True AndAlso borrar_titulo = True Then
                    ' With both flags set, success needs 2 in the first table or 3 in the second.
                    ' When the first table already holds 2, OrElse skips the second table.
                    ' Otherwise, reading Tables(1) with no second table throws, and the Catch
                    ' stores the exception text in [error].
                    If DS.Tables(0).Rows(0).Item(0) = 2 OrElse DS.Tables(1).Rows(0).Item(0) = 3 Then
                        Return True
                    ElseIf DS.Tables(0).Rows(0).Item(0) = -2 OrElse DS.Tables(0).Rows(0).Item(0) = -3 OrElse DS.Tables(0).Rows(0).Item(0) = -1 Then
                        [error] = "Ocurriò un error al borrar el TITULO"
                        Return False
                    End If
                End If
            End If
        Catch ex As Exception
            [error] = ex.ToString
        End Try

        If sqlconexion.State = ConnectionState.Open Then sqlconexion.Close()
        ' A second Dispose after the one inside the Try is harmless; it covers the paths where an
        ' exception skipped the first one.
        Ad.Dispose()
        Return False

    End Function
#End Region

#Region "ingles_portada"
    ''' <summary>
    ''' Linear scan of the clave_materia column comparing text exactly, so spaces or leading zeros
    ''' must match on both sides. A null or empty table returns False without scanning.
    ''' </summary>
    Public Function Valida_Clave_Ingles _
                (ByVal clave_materia As String, ByVal DT_Ingles As DataTable) As Boolean
        If Not DT_Ingles Is Nothing AndAlso DT_Ingles.Rows.Count > 0 Then
            For i As Short = 0 To DT_Ingles.Rows.Count - 1
                If CStr(DT_Ingles.Rows(i).Item("clave_materia")) = clave_materia Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function
#End Region

#End Region

#Region "Examen_Regreza"
    ''' <summary>
    ''' Classifies a grade into the exam it leads to. SD, NP and NA give T, AC gives O, a number
    ''' from 5 up to but not including 6 gives E, below 5 gives T, and 6 or more gives O. Text CDbl
    ''' cannot parse, such as "XX" or an empty string, lands in the Catch and also gives O.
    ''' Examples: "5.5" gives E, "4" gives T, "8" gives O.
    ''' </summary>
    Public Function Regresa_Examen_x_Calificacion _
                (ByVal calificacion As String, ByVal clave_unica As String, ByVal ciclo As String, ByVal periodo As String, _
                 ByVal grupo As String, ByVal clave_materia As String, _
                 ByVal rpe As String, ByVal plan As Short, ByVal carrera As String, ByVal generacion As Short, _
                 ByVal sqlconexion As SqlConnection, ByVal validaExtra As Boolean) As Char
        Try
            If calificacion.Trim = "SD" OrElse calificacion.Trim = "NP" OrElse calificacion.Trim = "NA" Then
                Return "T"c
            ElseIf calificacion.Trim = "AC" Then
                Return "O"c
            ElseIf CDbl(calificacion) >= 5 AndAlso CDbl(calificacion) < 6 Then
                Return "E"c
            ElseIf CDbl(calificacion) < 5 Then
                Return "T"c
            Else
                Return "O"c
            End If
        Catch ex As Exception
            Return "O"c
        End Try
    End Function

    ''' <summary>
    ''' Decides which later-exam records to erase after a grade changes. It classifies the previous
    ''' and the current grade with Regresa_Examen_x_Calificacion and compares the two letters. The
    ''' resulting flags are what Elimina_Calificaciones_Extra_Titulo_BD expects.
    ''' </summary>
    Public Sub Regresa_Examen_Borrar _
                (ByVal calificacion_anterior As String, ByVal calificacion_actual As String, ByRef borrar_extra As Boolean, ByRef borrar_titulo As Boolean, ByVal clave_unica As String, ByVal ciclo As String, ByVal periodo As String, _
                 ByVal grupo As String, ByVal clave_materia As String, _
                 ByVal rpe As String, ByVal plan As Short, ByVal carrera As String, ByVal generacion As Short, _
                 ByVal sqlconexion As SqlConnection)

        Dim tmp_ant As Char

        tmp_ant = Regresa_Examen_x_Calificacion(calificacion_anterior, clave_unica, _
                  ciclo, periodo, grupo, clave_materia, rpe, plan, carrera, generacion, sqlconexion, True)

        Dim tmp_act As Char

        tmp_act = Regresa_Examen_x_Calificacion(calificacion_actual, clave_unica, _
                ciclo, periodo, grupo, clave_materia, rpe, plan, carrera, generacion, sqlconexion, True)

        ' This branch clears both flags whatever the new class. A previous class of O, like any
        ' letter other than E and T, reaches the final Else, which also clears both flags.
        If tmp_ant = "0"c Then
            Select Case tmp_act
                Case "T"c, "E"c, "O"c
                    borrar_extra = False
                    borrar_titulo = False
            End Select
        ElseIf tmp_ant = "E"c Then
            Select Case tmp_act
                Case "O"c
                    borrar_extra = True
                    borrar_titulo = True
                Case "E"c
                    borrar_extra = False
                    borrar_titulo = False
                Case "T"c
                    borrar_extra = True
                    borrar_titulo = False
            End Select
        ElseIf tmp_ant = "T"c Then
            Select Case tmp_act
                Case "O"c
                    borrar_extra = True
                    borrar_titulo = True
                Case "E"c
                    borrar_extra = False
                    borrar_titulo = True
                Case "T"c
                    borrar_extra = False
                    borrar_titulo = False
            End Select
        Else
            borrar_extra = False
            borrar_titulo = False
        End If

    End Sub
#End Region

#Region "Validar_Def_Ex_Extra"
    ''' <summary>
    ''' Fetches the student's kardex rows for the subject and group through
    ''' Consulta_Materia_Kardex_x_ClaveUnica. The table is returned only when it has rows. An empty
    ''' result gives Nothing silently, and a failure gives Nothing after a message box.
    ''' </summary>
    Private Function Consulta_Materia_Kardex_x_ClaveUnica_BD(ByVal clave_unica As String, _
                ByVal clave_materia As String, _
                ByVal clave_grupo As String, ByVal ciclo As String, ByVal periodo As String, _
                ByVal plan As Short, ByVal carrera As String, ByVal generacion As Short, _
                ByVal rpe_profesor As String, _
                ByVal sqlconexion As SqlConnection) As DataTable

        Dim Ad As New SqlClient.SqlDataAdapter("Consulta_Materia_Kardex_x_ClaveUnica", sqlconexion)
        Dim DT As DataTable = Nothing

        Ad.SelectCommand.CommandType = CommandType.StoredProcedure

        Ad.SelectCommand.Parameters.Add("@clave_unica", SqlDbType.Int, 7)
        Ad.SelectCommand.Parameters("@clave_unica").Value = clave_unica

        Ad.SelectCommand.Parameters.Add("@clave_materia", SqlDbType.Int, 5)
        Ad.SelectCommand.Parameters("@clave_materia").Value = clave_materia

        Ad.SelectCommand.Parameters.Add("@grupo", SqlDbType.Char, 3)
        Ad.SelectCommand.Parameters("@grupo").Value = clave_grupo

        Ad.SelectCommand.Parameters.Add("@ciclo", SqlDbType.Char, 9)
        Ad.SelectCommand.Parameters("@ciclo").Value = ciclo

        Ad.SelectCommand.Parameters.Add("@periodo", SqlDbType.Char, 2)
        Ad.SelectCommand.Parameters("@periodo").Value = periodo

        Ad.SelectCommand.Parameters.Add("@plan", SqlDbType.Int, 4)
        Ad.SelectCommand.Parameters("@plan").Value = plan

        Ad.SelectCommand.Parameters.Add("@carrera", SqlDbType.Char, 3)
        Ad.SelectCommand.Parameters("@carrera").Value = carrera

        Ad.SelectCommand.Parameters.Add("@generacion", SqlDbType.Int, 4)
        Ad.SelectCommand.Parameters("@generacion").Value = generacion

        Ad.SelectCommand.Parameters.Add("@rpe", SqlDbType.Int, 5)
        Ad.SelectCommand.Parameters("@rpe").Value = rpe_profesor

        Try

            ' The passed connection must be closed on entry; Open on an open connection throws and
            ' ends in the error message box.
            sqlconexion.Open()
            DT = New DataTable
            Ad.Fill(DT)
            Ad.Dispose()
            sqlconexion.Close()

            If Not DT Is Nothing AndAlso DT.Rows.Count > 0 Then
                Return DT
            End If

        Catch ex As Exception
            MessageBox.Show("Ocurrió un error. favor de volver a intentar.", _
                              "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        If sqlconexion.State = ConnectionState.Open Then sqlconexion.Close()
        Ad.Dispose()
        Return Nothing
    End Function

    ''' <summary>
    ''' True as soon as one kardex row has clave_tipo_examen 2 and estado_materia "R", which is the
    ''' state Inserta_Kardex_BD writes for a non-passing grade. Nothing from the query, meaning no
    ''' rows or an error, gives False.
    ''' </summary>
    Public Function EstaReprobado_Extraordinario _
                (ByVal clave_unica As String, ByVal clave_materia As String, _
                ByVal clave_grupo As String, ByVal ciclo As String, ByVal periodo As String, _
                ByVal plan As Short, ByVal carrera As String, ByVal generacion As Short, _
                ByVal rpe_profesor As String, _
                ByVal sqlconexion As SqlConnection) As Boolean

        Dim DT As DataTable = Consulta_Materia_Kardex_x_ClaveUnica_BD _
             (clave_unica, clave_materia, clave_grupo, ciclo, periodo, plan, carrera, generacion, rpe_profesor, sqlconexion)

        If Not DT Is Nothing Then
            For i As Short = 0 To DT.Rows.Count - 1
                If CShort(DT.Rows(i).Item("clave_tipo_examen")) = 2 AndAlso DT.Rows(i).Item("estado_materia") = "R"c Then
                    Return True
                End If
            Next
        End If
        Return False

    End Function
#End Region

#Region "Valida_Materia_Opcion"
    ''' <summary>
    ''' Compares the first column of each row with the subject key through late-bound equality on
    ''' Object. A null or empty table gives False without scanning.
    ''' </summary>
    Private Function EsMateriaOpcion(ByVal clave_materia As String, ByVal DT As DataTable) As Boolean
        If Not DT Is Nothing AndAlso DT.Rows.Count > 0 Then
            For i As Short = 0 To DT.Rows.Count - 1
                If DT.Rows(i).Item(0) = clave_materia Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function
#End Region

#Region "Inserta_Medias_Fechas_Examenes"

#Region "Borrar"
    ''' <summary>
    ''' Calls Actualiza_Fechas_Kardex2 to store the acta number, acta date, delivery date and month
    ''' for the group's kardex rows, stamping the current time as the modification date. It returns
    ''' 1 when the procedure answers 1 or 2, 2 when it answers -1, and 3 otherwise. On every path
    ''' that returns 3, errorr ends holding the connection message, which overwrites any exception
    ''' text stored by the Catch.
    ''' </summary>
    Public Function Actualiza_Fechas_Kardex_BD(ByVal clave_unica As String, ByVal clave_ciclo_escolar As String, ByVal periodo As String, _
        ByVal clave_materia As String, ByVal clave_grupo As String, ByVal obj_tipo_examen As Short, ByVal modifico As String, _
        ByRef errorr As String, ByVal fecha_entrega_calificaciones As String, ByVal numero_acta As String, _
        ByVal fecha_acta As String, _
        ByVal plan As Short, ByVal carrera As String, ByVal generacion As Short, _
        ByVal sqlconexion As SqlConnection, ByVal mes As Short) As Short
        Dim Ad As New SqlClient.SqlDataAdapter("Actualiza_Fechas_Kardex2", sqlconexion)
        Dim DT As DataTable = Nothing

        Try

            Ad.SelectCommand.CommandType = CommandType.StoredProcedure
            Ad.SelectCommand.Parameters.Add("@clave_unica", SqlDbType.Int, 7)
            Ad.SelectCommand.Parameters("@clave_unica").Value = clave_unica
            Ad.SelectCommand.Parameters.Add("@clave_materia", SqlDbType.Int, 5)
            Ad.SelectCommand.Parameters("@clave_materia").Value = clave_materia
            Ad.SelectCommand.Parameters.Add("@clave_grupo", SqlDbType.Char, 3)
            Ad.SelectCommand.Parameters("@clave_grupo").Value = clave_grupo
            Ad.SelectCommand.Parameters.Add("@ciclo", SqlDbType.Char, 9)
            Ad.SelectCommand.Parameters("@ciclo").Value = clave_ciclo_escolar
            Ad.SelectCommand.Parameters.Add("@periodo", SqlDbType.Char, 2)
            Ad.SelectCommand.Parameters("@periodo").Value = periodo
            Ad.SelectCommand.Parameters.Add("@tipo_examen", SqlDbType.Int, 2)
            Ad.SelectCommand.Parameters("@tipo_examen").Value = obj_tipo_examen
            Ad.SelectCommand.Parameters.Add("@modifico", SqlDbType.VarChar, 50)
            Ad.SelectCommand.Parameters("@modifico").Value = modifico
            Ad.SelectCommand.Parameters.Add("@fecha_modificacion", SqlDbType.DateTime)
            Ad.SelectCommand.Parameters("@fecha_modificacion").Value = Date.Now()
            Ad.SelectCommand.Parameters.Add("@numero_acta", SqlDbType.VarChar, 6)
            Ad.SelectCommand.Parameters("@numero_acta").Value = numero_acta
            Ad.SelectCommand.Parameters.Add("@fecha_acta", SqlDbType.SmallDateTime)
            ' CDate throws for text that is not a date. That exception is caught below, and the
            ' call then returns 3.
            Ad.SelectCommand.Parameters("@fecha_acta").Value = CDate(fecha_acta)
            Ad.SelectCommand.Parameters.Add("@plan", SqlDbType.Int, 4)
            Ad.SelectCommand.Parameters("@plan").Value = plan
            Ad.SelectCommand.Parameters.Add("@carrera", SqlDbType.Char, 3)
            Ad.SelectCommand.Parameters("@carrera").Value = carrera
            Ad.SelectCommand.Parameters.Add("@generacion", SqlDbType.Int, 4)
            Ad.SelectCommand.Parameters("@generacion").Value = generacion
            Ad.SelectCommand.Parameters.Add("@fecha_entrega_calificaciones", SqlDbType.DateTime)
            Ad.SelectCommand.Parameters("@fecha_entrega_calificaciones").Value = CDate(fecha_entrega_calificaciones)
            Ad.SelectCommand.Parameters.Add("@mes", SqlDbType.Int, 2)
            Ad.SelectCommand.Parameters("@mes").Value = mes

            sqlconexion.Open()
            DT = New DataTable
            Ad.Fill(DT)
            Ad.Dispose()
            sqlconexion.Close()

            If Not DT Is Nothing AndAlso DT.Rows.Count > 0 Then
                If DT.Rows(0).Item(0) = 1 OrElse DT.Rows(0).Item(0) = 2 Then
                    Return 1
                ElseIf DT.Rows(0).Item(0) = -1 Then
                    Return 2
                End If
            Else

            End If

        Catch ex As Exception
            errorr = ex.ToString
        End Try

        If sqlconexion.State = ConnectionState.Open Then sqlconexion.Close()
        Ad.Dispose()
        errorr = "NO se pudo conectar al SERVIDOR"
        Return 3
    End Function
#End Region

#End Region

#Region "Valida_Todos_Grupos_Revelidadas"

#Region "Borrar"
    ''' <summary>
    ''' Warns about students whose enrolment in the subject is not correct and lets the user decide
    ''' whether to go on. It returns True when the query lists nobody or the user answers Yes, and
    ''' False only on No. Example: returned first-column values 123 and 456 show as "123,456" in the
    ''' prompt, with a count of 2.
    ''' </summary>
    Public Function Valida_Revalidaciones_Faltantes _
                (ByVal clave_ciclo_escolar As String, ByVal periodo As String, _
                    ByVal clave_materia As String, ByVal clave_grupo As String, _
                    ByVal plan As Short, ByVal carrera As String, ByVal sqlconexion As SqlClient.SqlConnection) As Boolean
        Dim alumnosxComa As String = ""
        ' alumnosxComa is handed over as the ByRef error argument, so the helper may write error
        ' text into it. It is reset to an empty string before the list of students is built.
        Dim dt_revalidaciones As DataTable = Revisa_AlumnosFaltaRevalidacion_BD _
                    (clave_ciclo_escolar, periodo, clave_materia, clave_grupo, alumnosxComa, plan, carrera, sqlconexion)
        If Not dt_revalidaciones Is Nothing Then
            alumnosxComa = ""
            For i As Short = 0 To dt_revalidaciones.Rows.Count - 1
                If alumnosxComa = "" Then
                    alumnosxComa = dt_revalidaciones.Rows(i).Item(0)
                Else
                    alumnosxComa = alumnosxComa & "," & dt_revalidaciones.Rows(i).Item(0)
                End If
            Next
            If MessageBox.Show("Existen: [" & dt_revalidaciones.Rows.Count.ToString & "] Alumno(s) que no tienen correcta la " & _
                               "inscripción de la materia, y no será posible guardarla. " & vbCrLf & vbCrLf & _
                               alumnosxComa & vbCrLf & vbCrLf & "¿ Aun así desea continuar con la captura de calificaciones ?", "PREGUNTA", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                Return False
            End If
        End If
        Return True
    End Function
#End Region

    ''' <summary>
    ''' Runs Revisa_AlumnosFaltaRevalidacion and returns its rows only when the first cell is
    ''' neither 0 nor -1. Those two codes, an empty result or an exception all give Nothing. In
    ''' those cases errorr ends holding the connection message.
    ''' </summary>
    Private Function Revisa_AlumnosFaltaRevalidacion_BD _
                (ByVal clave_ciclo_escolar As String, ByVal periodo As String, _
                    ByVal clave_materia As String, ByVal clave_grupo As String, ByRef errorr As String, _
                    ByVal plan As Short, ByVal carrera As String, ByVal sqlconexion As SqlClient.SqlConnection) As DataTable


        Dim AD As New SqlClient.SqlDataAdapter("Revisa_AlumnosFaltaRevalidacion", sqlconexion)
        Dim DT As DataTable = Nothing

        Try
            AD.SelectCommand.CommandType = CommandType.StoredProcedure
            AD.SelectCommand.Parameters.Add("@clave_materia", SqlDbType.Int, 5)
            AD.SelectCommand.Parameters("@clave_materia").Value = clave_materia
            AD.SelectCommand.Parameters.Add("@grupo", SqlDbType.Char, 3)
            AD.SelectCommand.Parameters("@grupo").Value = clave_grupo
            AD.SelectCommand.Parameters.Add("@ciclo", SqlDbType.Char, 9)
            AD.SelectCommand.Parameters("@ciclo").Value = clave_ciclo_escolar
            AD.SelectCommand.Parameters.Add("@periodo", SqlDbType.Char, 2)
            AD.SelectCommand.Parameters("@periodo").Value = periodo
            AD.SelectCommand.Parameters.Add("@plan", SqlDbType.Int, 4)
            AD.SelectCommand.Parameters("@plan").Value = plan
            AD.SelectCommand.Parameters.Add("@carrera", SqlDbType.Char, 3)
            AD.SelectCommand.Parameters("@carrera").Value = carrera

            sqlconexion.Open()
            DT = New DataTable
            AD.Fill(DT)
            AD.Dispose()
            sqlconexion.Close()

            If Not DT Is Nothing AndAlso DT.Rows.Count > 0 Then
                If DT.Rows(0).Item(0) = 0 OrElse DT.Rows(0).Item(0) = -1 Then
                Else
                    Return DT
                End If
            Else

            End If

        Catch ex As Exception
            errorr = ex.ToString
        End Try

        If sqlconexion.State = ConnectionState.Open Then sqlconexion.Close()
        AD.Dispose()
        errorr = "NO se pudo conectar al SERVIDOR"
        Return Nothing
    End Function

#End Region

#Region "Validar_NO_Acta"
    Public Function Validar_No_Acta(ByRef tb_no_acta As TextBox, ByRef existen_datos As Boolean, ByRef no_Acta As String, _
                                    ByVal chb_no_acta As CheckBox, ByVal ordinario As Boolean) As Boolean
        'validar que no intente guardar informacion sin el acta
        If ordinario Then
            ' Only applies when ordinario is True; otherwise the method returns True and changes
            ' nothing. A checked box with an empty acta number shows an error, focuses and selects
            ' the text box, and returns False.
            If chb_no_acta.CheckState = CheckState.Checked Then
                If tb_no_acta.Text = "" OrElse tb_no_acta.Text.Length = 0 Then
                    MessageBox.Show("Es necesario que capture el numero de acta.", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    tb_no_acta.Focus()
                    tb_no_acta.SelectAll()
                    Return False
                End If
            End If

            ' Text shorter than 3 characters with the box unchecked sets existen_datos False.
            ' existen_datos is never set True here, so the caller's incoming value decides whether
            ' the number is copied. Example: "12" unchecked clears existen_datos and leaves
            ' no_Acta as it was. "1234" with existen_datos True copies "1234" into no_Acta.
            If (tb_no_acta.Text = "" OrElse tb_no_acta.Text.Length < 3) AndAlso chb_no_acta.CheckState <> CheckState.Checked Then
                existen_datos = False
            End If

            If existen_datos = True Then
                no_Acta = tb_no_acta.Text
            End If
        End If
        Return True
    End Function
#End Region

#Region "GRUPOS_PARCIALES"

#Region "Valida_Existe_Calificacion_Parciales"

    Public Function ValidaPonderacionCapturada_vs_ExamenesCapturados _
                (ByVal obj_caso_ponderacion As ComunesCalif.Comunes.CASOS_PONDERACION, ByVal DT_Parciales As DataTable, _
                 ByVal DT_Claves_Unicas As DataTable) As Boolean

        ' Checks whether any listed student already has a nonblank result of the type the
        ' weighting case implies. Students come from the first column of DT_Claves_Unicas, and the
        ' first match returns True. NINGUNO does nothing and falls through to False.
        Select Case obj_caso_ponderacion
            Case ComunesCalif.Comunes.CASOS_PONDERACION.NINGUNO

            Case ComunesCalif.Comunes.CASOS_PONDERACION.PROMEDIO_PARCIALES
                ' PROMEDIO_PARCIALES looks for clave_tipo_examen 8 and returns False outright when
                ' DT_Parciales is null or empty.
                If DT_Parciales Is Nothing OrElse DT_Parciales.Rows.Count = 0 Then
                    Return False
                Else
                    For i As Short = 0 To DT_Claves_Unicas.Rows.Count - 1
                        For j As Short = 0 To DT_Parciales.Rows.Count - 1
                            If DT_Parciales.Rows.Item(j).Item("clave_unica") = DT_Claves_Unicas.Rows(i).Item(0) AndAlso _
                                DT_Parciales.Rows.Item(j).Item("clave_tipo_examen") = 8 AndAlso _
                                    DT_Parciales.Rows.Item(j).Item("calificacion") IsNot DBNull.Value AndAlso _
                                    CStr(DT_Parciales.Rows.Item(j).Item("calificacion")).Trim <> "" Then

                                Return True

                            End If
                        Next
                    Next
                End If
            Case Else
                ' RESPUESTA_INDIVIDUAL looks for type 9 and RESPUESTA_INDIVIDUAL_REDONDEO for type
                ' 10. Any other case keeps 0. Unlike the branch above, DT_Parciales is read here
                ' without a null check.
                Dim tipo_examen As Short = 0

                If obj_caso_ponderacion = ComunesCalif.Comunes.CASOS_PONDERACION.RESPUESTA_INDIVIDUAL Then
                    tipo_examen = 9
                ElseIf obj_caso_ponderacion = ComunesCalif.Comunes.CASOS_PONDERACION.RESPUESTA_INDIVIDUAL_REDONDEO Then
                    tipo_examen = 10
                End If

                For i As Short = 0 To DT_Claves_Unicas.Rows.Count - 1
                    For j As Short = 0 To DT_Parciales.Rows.Count - 1
                        If DT_Parciales.Rows.Item(j).Item("clave_unica") = DT_Claves_Unicas.Rows(i).Item(0) AndAlso _
                            DT_Parciales.Rows.Item(j).Item("clave_tipo_examen") = tipo_examen AndAlso _
                                DT_Parciales.Rows.Item(j).Item("calificacion") IsNot DBNull.Value AndAlso _
                                CStr(DT_Parciales.Rows.Item(j).Item("calificacion")).Trim <> "" Then

                            Return True

                        End If
                    Next
                Next

        End Select

        Return False

    End Function
#End Region

    ''' <summary>
    ''' Builds or refreshes one student's CALXALUMNO snapshot from a grid row. With
    ''' insertaSinFaltas, only the grade at col is read. A non-ordinario reads the grade at col and
    ''' the absences at col+1. An ordinario is read according to facultad. A null or empty lista is
    ''' replaced by a new ArrayList, so callers must keep the returned list rather than rely on the
    ''' one they passed.
    ''' </summary>
    Private Function Inserta_Lista_Calificaciones_Inicial(ByVal obj As DataGridViewRow, _
        ByVal lista As ArrayList, ByVal es_ordinario As Boolean, ByVal facultad As String, _
        ByVal col As Short, ByVal existe_promedio_parcial As Boolean, ByVal existe_ordinario As Boolean, _
        ByVal insertaSinFaltas As Boolean, ByVal clavePlanEstudios As Short, ByVal claveCarrera As Char) As ArrayList

        Dim calificacion_xalumno As CALXALUMNO = Nothing
        Dim calificacion As String = ""
        Dim ra_calificacion As String = "NA"
        Dim falta As Short = 0
        Dim prom_par As String = ""
        Dim ra_prom_par As String = "NA"

        If lista Is Nothing OrElse lista.Count = 0 Then
            lista = New ArrayList
        End If

        If insertaSinFaltas = True Then
            calificacion = Regresa_Calificacion_Solo(obj, col)
        Else
            If es_ordinario = False Then
                calificacion = Regresa_Calificacion(obj, col, falta)
            Else
                ' Facultad "020" reads only the partial average two columns to the left, plus its
                ' companion, and leaves calificacion empty. Facultad "009" shifts columns: with a
                ' partial average but no ordinario yet, the average is at col and the grade two
                ' columns right; otherwise the average is two columns left and the grade at col.
                ' Other facultades read grade and absences like the non-ordinario path.
                If facultad = "020" Then
                    'Prom_Par
                    prom_par = Regresa_Calificacion2(obj, col - 2, ra_prom_par)
                ElseIf facultad = "009" Then

                    If existe_promedio_parcial = True AndAlso existe_ordinario = False Then

                        'Prom_Par
                        prom_par = Regresa_Calificacion2(obj, col, ra_prom_par)

                        'Parcial
                        calificacion = Regresa_Calificacion2(obj, col + 2, ra_calificacion)
                    Else
                        'Prom_Par
                        prom_par = Regresa_Calificacion2(obj, col - 2, ra_prom_par)

                        'Parcial
                        calificacion = Regresa_Calificacion2(obj, col, ra_calificacion)
                    End If
                Else
                    'calificacion
                    calificacion = Regresa_Calificacion(obj, col, falta)
                End If
            End If
        End If

        'Ver si ya se encuentra el Alumno dentro de la lista
        For i As Short = 0 To lista.Count - 1

            ' An existing entry with the same clave_unica is updated and put back at the same
            ' index, so the list keeps grid order and gains no duplicate. Its parc_ord and
            ' ra_parc_ord are reset to empty strings.
            If CType(lista(i), CALXALUMNO).clave_unica = obj.Cells("clave_unica").Value Then
                calificacion_xalumno = CType(lista(i), CALXALUMNO)
                lista.RemoveAt(i)

                calificacion_xalumno.calificacion = calificacion
                calificacion_xalumno.falta = falta
                calificacion_xalumno.ra_calificacion = ra_calificacion

                calificacion_xalumno.prom_par = prom_par
                calificacion_xalumno.ra_prom_par = ra_prom_par

                calificacion_xalumno.parc_ord = ""
                calificacion_xalumno.ra_parc_ord = ""

                lista.Insert(i, calificacion_xalumno)

                Return lista
            End If

        Next

        ' A student not yet in the list is appended at the end, with empty parc_ord and
        ' ra_parc_ord.
        calificacion_xalumno = New CALXALUMNO _
            (CStr(obj.Cells("clave_unica").Value), _
                calificacion, falta, _
                ra_calificacion, prom_par _
                , ra_prom_par, _
                "", "")

        lista.Add(calificacion_xalumno)
        Return lista

    End Function

    ''' <summary>
    ''' Returns the grade cell and reads the absence count from the next column. If that cell is
    ''' empty or not a number, CShort throws and falta stays 0. Example: cells "8" and "3" return
    ''' "8" with falta 3. An empty grade returns a single space without reading absences.
    ''' </summary>
    Public Function Regresa_Calificacion(ByVal obj As DataGridViewRow, ByVal col As Short, ByRef falta As Short) As String

        falta = 0
        If obj.Cells(col).Value IsNot DBNull.Value AndAlso obj.Cells(col).Value <> "" Then

            Try
                falta = CShort(obj.Cells(col + 1).Value)
            Catch ex As Exception

            End Try

            Return obj.Cells(col).Value
        Else
            Return " "
        End If

    End Function

    ''' <summary>
    ''' Works like Regresa_Calificacion, but takes the next column as text. reg_adm is "NA" when the
    ''' grade is empty, "" when reading the next cell fails, and otherwise that cell's value.
    ''' </summary>
    Public Function Regresa_Calificacion2(ByVal obj As DataGridViewRow, ByVal col As Short, ByRef reg_adm As String) As String
        reg_adm = "NA"
        If obj.Cells(col).Value IsNot DBNull.Value AndAlso obj.Cells(col).Value <> "" Then

            Try
                reg_adm = obj.Cells(col + 1).Value
            Catch ex As Exception
                reg_adm = ""
            End Try

            Return obj.Cells(col).Value
        Else
            Return " "
        End If
    End Function

    ''' <summary>
    ''' Walks every grid row in order and feeds each one to Inserta_Lista_Calificaciones_Inicial,
    ''' threading the returned list through the calls. This builds the snapshot that
    ''' Cambio_DatoxAlumno later compares against. A grid with no DataSource or no rows returns the
    ''' incoming list untouched, which may be Nothing.
    ''' </summary>
    Public Function Crea_Lista_Inicial2 _
               (ByVal lista_calificaciones_inicial As ArrayList, ByVal dgv_datos As DataGridView, _
                    ByVal col_actual As Short, ByVal es_ordinario As Boolean, ByVal facultad As String, _
                    ByVal existe_promedio_parcial As Boolean, ByVal existe_ordinario As Boolean, _
                    ByVal insertaSinFaltas As Boolean, ByVal clavePlanEstudios As Short, ByVal claveCarrera As Char) As ArrayList

        If Not dgv_datos.DataSource Is Nothing AndAlso dgv_datos.Rows.Count > 0 Then
            For i As Short = 0 To dgv_datos.RowCount - 1
                'ACTUALIZAR LISTA
                lista_calificaciones_inicial = Inserta_Lista_Calificaciones_Inicial _
                             (dgv_datos.Rows(i), lista_calificaciones_inicial, es_ordinario, facultad, col_actual, _
                                        existe_promedio_parcial, existe_ordinario, _
                                        insertaSinFaltas, clavePlanEstudios, claveCarrera)
            Next
        End If

        Return lista_calificaciones_inicial

    End Function

    ''' <summary>
    ''' Reconciles the grid with exam receipt numbers from OBJ_COMUNES.Consulta_No_Recibo_BD. Grade
    ''' cells start locked. Students with a receipt get it copied into no_recibo and their grade
    ''' cell unlocked, and a warning label appears when some student lacks one. Facultades "015" and
    ''' "011" get empty grades filled with "NP" before locking. Facultades "020" and "019" follow
    ''' their own path, which hides rows and may set alumnosValidos False. The receipt table is
    ''' returned as received.
    ''' </summary>
    Public Function Bloquea_Alumnos_NoRecibo_WIN2(ByVal ciclo As String, ByVal periodo As String, ByVal clave_materia As String, _
            ByVal mes_titulo As Short, ByVal tipo_examen As Short, ByVal rpe_profesor As Integer, _
            ByVal DT_datagrid As DataTable, ByVal DS_dATOS As DataSet, _
            ByRef dgv_datos As DataGridView, ByRef lab_msg_extra As Label, _
            ByVal indiceColumna As Short, ByVal facultad As String, ByVal OBJ_COMUNES As ComunesCalif.Comunes, _
            ByVal cadena As String, ByVal renModificando As Short, ByRef alumnosValidos As Boolean, _
            ByVal clavePlanEstudios As Short, ByVal claveCarrera As String) As DataTable

        Dim quitar As Boolean = False
        ' The label's current text is passed to the query as one of its arguments.
        Dim DT_recibo_alumno As DataTable = OBJ_COMUNES.Consulta_No_Recibo_BD(ciclo, periodo, clave_materia, lab_msg_extra.Text, mes_titulo, _
                                                                              tipo_examen, rpe_profesor, cadena)

        If Not DT_recibo_alumno Is Nothing AndAlso DT_recibo_alumno.Rows.Count > 0 Then
            If Not dgv_datos Is Nothing AndAlso dgv_datos.Rows.Count > 0 Then
                For i As Short = 0 To dgv_datos.Rows.Count - 1

                    ' Setting ReadOnly False first lets the code write "NP" into a DBNull grade;
                    ' the cell is locked again right after.
                    If facultad = "015" OrElse facultad = "011" Then
                        dgv_datos.Rows(i).Cells(indiceColumna).ReadOnly = False
                        If dgv_datos.Rows(i).Cells(indiceColumna).Value Is DBNull.Value Then
                            dgv_datos.Rows(i).Cells(indiceColumna).Value = "NP"

                        End If
                        dgv_datos.Rows(i).Cells(indiceColumna).ReadOnly = True
                    Else
                        dgv_datos.Rows(i).Cells(indiceColumna).ReadOnly = True
                    End If

                Next
                For i As Short = 0 To dgv_datos.Rows.Count - 1
                    quitar = False
                    For j As Short = 0 To DT_recibo_alumno.Rows.Count - 1
                        If CStr(dgv_datos.Rows(i).Cells("clave_unica").Value) = CStr(DT_recibo_alumno.Rows(j).Item("clave_unica")) Then
                            ' ToString on a DBNull receipt gives an empty string, so a null
                            ' receipt is caught by the empty-string test and counts as missing.
                            If DT_recibo_alumno.Rows(j).Item("no_recibo").ToString Is Nothing OrElse _
                                DT_recibo_alumno.Rows(j).Item("no_recibo").ToString Is DBNull.Value OrElse _
                                    DT_recibo_alumno.Rows(j).Item("no_recibo").ToString = "" Then

                                If facultad <> "020" AndAlso facultad <> "019" Then '020 Prepa Ene
                                    lab_msg_extra.Text = "Existen alumnos que no tienen registrado el número de recibo correspondiente al examen.  No será posible capturar su calificación."
                                    lab_msg_extra.Visible = True
                                End If

                            Else
                                ' When a receipt is found, it is copied into the grid and the
                                ' grade cell is unlocked. The "NP" reassignment leaves an existing
                                ' NP as it is.
                                dgv_datos.Rows(i).Cells("no_recibo").Value = DT_recibo_alumno.Rows(j).Item("no_recibo")
                                If facultad <> "020" Then '020 Prepa Ene
                                    If Not dgv_datos.Rows(i).Cells(indiceColumna).Value Is DBNull.Value AndAlso dgv_datos.Rows(i).Cells(indiceColumna).Value = "NP" Then
                                        dgv_datos.Rows(i).Cells(indiceColumna).Value = "NP"
                                    End If
                                    dgv_datos.Rows(i).Cells(indiceColumna).ReadOnly = False
                                Else
                                    If dgv_datos.Rows(i).Cells(indiceColumna).ReadOnly = True Then
                                        dgv_datos.Rows(i).Cells(indiceColumna).ReadOnly = False
                                    End If
                                End If
                                quitar = True

                            End If

                            Exit For
                        End If
                    Next
                    ' quitar stays False both for a student absent from the receipt table and for
                    ' one whose receipt is empty. Either case shows the warning, except for
                    ' facultades "020" and "019".
                    If quitar = False Then

                        If facultad <> "020" AndAlso facultad <> "019" Then '020 Prepa Ene
                            lab_msg_extra.Text = "Existen alumnos que no tienen registrado el número de recibo correspondiente al examen.  No será posible capturar su calificación."
                            lab_msg_extra.Visible = True
                        End If
                    End If
                Next

                ' For "020" and "019", every row whose no_recibo is filled is hidden, and quitar
                ' records whether at least one row had none. If every row had a receipt, the label
                ' reads "No hay Alumnos" and alumnosValidos becomes False.
                If facultad = "020" OrElse facultad = "019" Then
                    quitar = False

                    For i As Short = 0 To dgv_datos.Rows.Count - 1
                        If Not dgv_datos.Rows(i).Cells("no_recibo").Value Is Nothing AndAlso Not dgv_datos.Rows(i).Cells("no_recibo").Value Is DBNull.Value AndAlso Not dgv_datos.Rows(i).Cells("no_recibo").Value = "" Then
                            ' Binding is suspended before hiding because a bound row at the
                            ' CurrencyManager's position cannot be made invisible while binding is
                            ' active.
                            CType(dgv_datos.BindingContext(dgv_datos.DataSource), CurrencyManager).SuspendBinding()
                            dgv_datos.Rows(i).Visible = False
                        Else
                            quitar = True
                        End If
                    Next
                    If quitar = False Then
                        lab_msg_extra.Text = "No hay Alumnos"
                        lab_msg_extra.Visible = True
                        alumnosValidos = False
                    End If

                End If

            End If
        Else
            ' With no receipts at all: "015" and "011" fill "NP" and lock the cell. "020" and
            ' "019" hide every row and flag that there are no students. Any other facultad just
            ' locks the grade cell.
            For i As Short = 0 To dgv_datos.Rows.Count - 1
                If facultad = "015" OrElse facultad = "011" Then
                    dgv_datos.Rows(i).Cells(indiceColumna).ReadOnly = False
                    'Verificar
                    If dgv_datos.Rows(i).Cells(indiceColumna).Value Is DBNull.Value Then
                        dgv_datos.Rows(i).Cells(indiceColumna).Value = "NP"

                    End If
                    dgv_datos.Rows(i).Cells(indiceColumna).ReadOnly = True
                Else
                    If facultad = "020" OrElse facultad = "019" Then '020 Prepa Ene
                        lab_msg_extra.Text = "No hay Alumnos"
                        lab_msg_extra.Visible = True
                        alumnosValidos = False

                        CType(dgv_datos.BindingContext(dgv_datos.DataSource), CurrencyManager).SuspendBinding()
                        dgv_datos.Rows(i).Visible = False
                    Else

                        dgv_datos.Rows(i).Cells(indiceColumna).ReadOnly = True
                    End If
                End If
            Next

            ' For facultades other than "020" and "019", the missing-receipt warning is shown
            ' whenever the grid's table has rows.
            If DT_datagrid.Rows.Count > 0 Then

                If facultad <> "020" AndAlso facultad <> "019" Then '020 Prepa Ene
                    lab_msg_extra.Text = "Existen alumnos que no tienen registrado el número de recibo correspondiente al examen.  No será posible capturar su calificación."
                    lab_msg_extra.Visible = True

                End If
            End If

            ' renModificando must be a valid row index here. Its grade cell is deselected, and
            ' then the whole selection is cleared.
            If dgv_datos.Rows.Count > 0 Then
                dgv_datos.Rows(renModificando).Cells(indiceColumna).Selected = False
                dgv_datos.ClearSelection()
            End If
        End If

        Return DT_recibo_alumno

    End Function

    ''' <summary>
    ''' Reports whether anything that needs saving has changed: the application date, the delivery
    ''' date or, for ordinario, the acta number. Dates go through ToShortDateString and back, so
    ''' only the calendar day counts: 10:00 and 15:30 on the same day are equal. The acta text is
    ''' trimmed, but actaInicial is compared as given, so " 123" as actaInicial against "123" counts
    ''' as a change.
    ''' </summary>
    Public Function Cambios_Fechas_NoActa(ByVal fecha_aplicacion_inicial As Date, ByVal fecha_entrega_inicial As Date, _
                                          ByVal fecha_aplicacion_final As Date, ByVal fecha_entrega_final As Date,
                                          ByVal ordinario As Boolean, ByVal actaInicial As String,
                                          ByRef tb_no_acta As TextBox) As Boolean

        If CDate(fecha_aplicacion_inicial.ToShortDateString) <> CDate(fecha_aplicacion_final.ToShortDateString) Then
            Return True
        End If

        If CDate(fecha_entrega_inicial.ToShortDateString) <> CDate(fecha_entrega_final.ToShortDateString) Then
            Return True
        End If

        If ordinario = True Then
            If tb_no_acta.Text.Trim <> actaInicial Then
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Finds the student's snapshot by clave_unica and returns True only when the trimmed grid
    ''' grade differs from the stored one. A blank cell comes back as a single space and trims to
    ''' empty, so it matches a stored blank. A student missing from the list, or a null or empty
    ''' list, gives False.
    ''' </summary>
    Public Function Cambio_DatoxAlumno _
                (ByVal lista As ArrayList, ByVal obj As DataGridViewRow, ByVal col As Short) As Boolean

        If Not lista Is Nothing AndAlso lista.Count > 0 Then

            For i As Short = 0 To lista.Count - 1
                If CType(lista(i), CALXALUMNO).clave_unica = obj.Cells("clave_unica").Value Then

                    If Regresa_Calificacion_Solo(obj, col).Trim <> CType(lista(i), CALXALUMNO).calificacion.Trim Then
                        Return True
                    End If
                    Exit For

                End If
            Next

        End If

        Return False

    End Function

#End Region

#Region "CapturaCalificacionesPublicadas_OrdinarioCalifPublicada"

#Region "Valida_Calificacion_No_Publicada"

    Public Function BuscaCalificacionesNoPublicadas _
                (ByVal DT As DataTable, ByVal tipoExamen As Short, ByVal facultad As String, ByVal ordinario As Boolean) As Boolean

        If Not DT Is Nothing AndAlso DT.Rows.Count > 0 Then
            For i As Short = 0 To DT.Rows.Count - 1
                ' Rows with a DBNull numero_parcial are skipped. Outside facultad "009", the first
                ' row whose numero_parcial equals tipoExamen returns False. In "009", that row's
                ' ordinario column must also equal the ordinario flag. True means no matching row
                ' was found, including for a null or empty table.
                If IsDBNull(DT.Rows(i).Item("numero_parcial")) Then Continue For

                If DT.Rows(i).Item("numero_parcial") = tipoExamen Then
                    If facultad = "009" Then
                        'SI
                        If DT.Rows(i).Item("ordinario") = ordinario Then
                            Return False
                        End If
                    Else
                        ' NO
                        Return False
                    End If
                End If
            Next
        End If

        Return True

    End Function
#End Region

#End Region

#Region "ValidaListaInicial"

    ''' <summary>
    ''' Sorting the DataTable's DefaultView by nombre_alumno reorders a grid bound to that table
    ''' before the coloring pass, so the stripes follow the sorted order. Odd row indexes (1, 3, 5,
    ''' ...) get the given back color, and even rows keep their style. With celdaError, rows whose
    ''' error cell is "s" get white-on-red text in column 1. The same grid instance is returned.
    ''' </summary>
    Public Function Ordenar_ColorearRenglon _
               (ByVal DT_datagrid As DataTable, ByVal dgv_datos As DataGridView, _
                 ByVal colore As Color, ByVal celdaError As Boolean) As DataGridView

        Dim DV As New DataView
        DV = DT_datagrid.DefaultView
        DV.Sort = "nombre_alumno asc"

        For j As Short = 0 To dgv_datos.Rows.Count - 1
            If j Mod 2 <> 0 Then
                dgv_datos.Rows(j).DefaultCellStyle.BackColor = colore
            Else
            End If

            If celdaError = True Then
                If dgv_datos.Rows(j).Cells("error").Value = "s" Then
                    dgv_datos.Rows(j).Cells(1).Style.BackColor = Color.Red
                    dgv_datos.Rows(j).Cells(1).Style.ForeColor = Color.White
                End If
            End If
        Next

        Return dgv_datos

    End Function

#End Region

#Region "Ponderacion"
    ''' <summary>
    ''' Removes an index offset from an exam type. Example: with sumar_indice_examenes 10, type 12
    ''' returns 2. Only results 1 to 4 are remapped; any other type comes back as its own numeric
    ''' value.
    ''' </summary>
    Private Function Acomoda_TipoExamen _
                (ByVal tipo_examen As ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA, ByVal sumar_indice_examenes As Short) As Short
        Select Case tipo_examen
            Case 1 + sumar_indice_examenes
                Return 1
            Case 2 + sumar_indice_examenes
                Return 2
            Case 3 + sumar_indice_examenes
                Return 3
            Case 4 + sumar_indice_examenes
                Return 4
            Case Else
                Return CShort(tipo_examen)
        End Select
    End Function

    ''' <summary>
    ''' Only a manual weighting, with chb_automatica unchecked, is checked. The six boxes are summed
    ''' through RegresaValor, where blank or non-numeric text counts as 0, and any total other than
    ''' exactly 100 returns an error message. Example: 30, 30, 40 and three blanks sum to 100 and
    ''' return "". 30 and 30 alone return the under-100 message. An empty return means valid.
    ''' </summary>
    Public Function Valida_100_Porciento(ByVal chb_automatica As CheckBox, _
                               ByVal chb_pond1 As CheckBox, ByVal chb_pond2 As CheckBox, ByVal chb_pond3 As CheckBox, _
                               ByVal chb_pond4 As CheckBox, ByVal chb_pond5 As CheckBox, ByVal chb_pond6 As CheckBox, _
                               ByVal tb_pond1 As TextBox, ByVal tb_pond2 As TextBox, ByVal tb_pond3 As TextBox, _
                               ByVal tb_pond4 As TextBox, ByVal tb_pond5 As TextBox, ByVal tb_pond6 As TextBox) As String

        Dim tmp_total_parciales As Short = 0

        If chb_automatica.CheckState = CheckState.Unchecked Then

            tmp_total_parciales += Compartida.RegresaValor _
                (tb_pond1, False)

            tmp_total_parciales += Compartida.RegresaValor _
                (tb_pond2, False)

            tmp_total_parciales += Compartida.RegresaValor _
                (tb_pond3, False)

            tmp_total_parciales += Compartida.RegresaValor _
                (tb_pond4, False)

            tmp_total_parciales += Compartida.RegresaValor _
                (tb_pond5, False)

            tmp_total_parciales += Compartida.RegresaValor _
                (tb_pond6, False)

            If tmp_total_parciales > 100 Then
                Return "La suma del total de las ponderaciones no puede exceder el 100%."
            ElseIf tmp_total_parciales < 100 Then
                Return "La suma de del total de las ponderaciones no puede ser menos de 100%."
            End If
        End If

        Return ""

    End Function

    ''' <summary>
    ''' Reads a whole-number weighting from a text box. With es_fraccion, the part after the slash
    ''' is parsed: "1 / 4" gives 4, because CShort accepts the leading space. Text without a slash
    ''' is parsed whole, since IndexOf returns -1. Blank fraction text and any text CShort rejects
    ''' give 0.
    ''' </summary>
    Public Function RegresaValor(ByVal tb As TextBox, ByVal es_fraccion As Boolean) As Short
        Dim valor As Short = 0

        Try
            If es_fraccion = False Then
                valor = CShort(tb.Text)
            Else
                If tb.Text.Trim.Length > 0 Then
                    valor = CShort(tb.Text.Substring(tb.Text.IndexOf("/") + 1))
                End If
            End If
        Catch ex As Exception
            valor = 0
        End Try
        Return valor
    End Function

    ''' <summary>
    ''' Looks up the stored weighting of partial i in the first table, whose first cell must be
    ''' nonzero for it to count as data. A fraction row (es_fraccion 1) sets automatica and turns
    ''' the value into "1 / n": 4 becomes "1 / 4", while "0" stays "0". This is the form
    ''' RegresaValor and EsFraccion read back. No matching partial returns "", and a data set
    ''' without usable data returns a single space.
    ''' </summary>
    Public Function RegresaValorPonderacionxParcial _
                (ByVal DS_Ponderaciones As DataSet, ByVal i As Short, ByRef automatica As Boolean) As String

        Dim valor As String = ""
        automatica = False

        If Not DS_Ponderaciones Is Nothing AndAlso Not DS_Ponderaciones.Tables(0) Is Nothing AndAlso DS_Ponderaciones.Tables(0).Rows(0).Item(0) <> 0 Then

            For j As Short = 0 To DS_Ponderaciones.Tables(0).Rows.Count - 1
                If DS_Ponderaciones.Tables(0).Rows(j).Item("numero_parcial") = i Then
                    valor = DS_Ponderaciones.Tables(0).Rows(j).Item("ponderacion")

                    If DS_Ponderaciones.Tables(0).Rows(j).Item("es_fraccion") = 1 Then automatica = True

                    Exit For
                End If
            Next

            If automatica = True Then
                If valor <> "0" Then valor = "1 / " & valor
            End If
        Else
            valor = " "
        End If

        Return valor

    End Function

    Public Function EsFraccion(ByVal parcialesxmateria As Short, ByVal tb_pond1 As TextBox, _
                               ByVal tb_pond2 As TextBox, ByVal tb_pond3 As TextBox, _
                               ByVal tb_pond4 As TextBox, ByVal tb_pond5 As TextBox, ByVal tb_pond6 As TextBox) As Short

        ' Returns 1 as soon as one of the first parcialesxmateria boxes holds a fraction, "1/n" as
        ' typed or "1 / n" as loaded; otherwise it returns 0. Boxes past the sixth are never read.
        For i As Short = 1 To parcialesxmateria
            Select Case i
                Case 1
                    If tb_pond1.Text.Replace(" ", "").Contains("1/") Then Return 1
                Case 2
                    If tb_pond2.Text.Replace(" ", "").Contains("1/") Then Return 1
                Case 3
                    If tb_pond3.Text.Replace(" ", "").Contains("1/") Then Return 1
                Case 4
                    If tb_pond4.Text.Replace(" ", "").Contains("1/") Then Return 1
                Case 5
                    If tb_pond5.Text.Replace(" ", "").Contains("1/") Then Return 1
                Case 6
                    If tb_pond6.Text.Replace(" ", "").Contains("1/") Then Return 1
            End Select
        Next

        Return 0

    End Function

    ''' <summary>
    ''' Saves one partial's weighting through Inserta_PonderacionesxParcial2 on a connection built
    ''' from cadena. It returns True only when the procedure answers 1. Answer -1, an empty result
    ''' or an exception sets mensaje and returns False. Any other code returns False with mensaje
    ''' untouched.
    ''' </summary>
    Public Function Inserta_PonderacionesxParcial_BD _
                (ByVal ciclo As String, ByVal periodo As String, ByVal clave_grupo As String, ByVal clave_materia As String, _
                 ByVal rpe_profesor As String, ByVal no_parcial As Short, ByVal ponderacion As Short, ByVal es_fraccion As Short, _
                 ByRef mensaje As String, ByVal id_casosponderacion As Short, ByVal cadena As String) As Boolean

        Dim sqlconexion As New SqlClient.SqlConnection(cadena)

        Dim Ad As New SqlClient.SqlDataAdapter("Inserta_PonderacionesxParcial2", sqlconexion)
        Dim DT As DataTable = Nothing

        Ad.SelectCommand.CommandType = CommandType.StoredProcedure
        Ad.SelectCommand.Parameters.Add("@ciclo", SqlDbType.Char, 9)
        Ad.SelectCommand.Parameters("@ciclo").Value = ciclo
        Ad.SelectCommand.Parameters.Add("@periodo", SqlDbType.Char, 2)
        Ad.SelectCommand.Parameters("@periodo").Value = periodo
        Ad.SelectCommand.Parameters.Add("@clave_grupo", SqlDbType.VarChar, 3)
        Ad.SelectCommand.Parameters("@clave_grupo").Value = clave_grupo
        Ad.SelectCommand.Parameters.Add("@clave_materia", SqlDbType.Int, 5)
        Ad.SelectCommand.Parameters("@clave_materia").Value = clave_materia
        Ad.SelectCommand.Parameters.Add("@rpe_profesor", SqlDbType.Int, 5)
        Ad.SelectCommand.Parameters("@rpe_profesor").Value = rpe_profesor
        Ad.SelectCommand.Parameters.Add("@numero_parcial", SqlDbType.Int, 1)
        Ad.SelectCommand.Parameters("@numero_parcial").Value = no_parcial
        Ad.SelectCommand.Parameters.Add("@ponderacion", SqlDbType.Int, 3)
        Ad.SelectCommand.Parameters("@ponderacion").Value = ponderacion
        Ad.SelectCommand.Parameters.Add("@es_fraccion", SqlDbType.Int, 1)
        Ad.SelectCommand.Parameters("@es_fraccion").Value = es_fraccion
        Ad.SelectCommand.Parameters.Add("@id_casosponderacion", SqlDbType.Int, 1)
        Ad.SelectCommand.Parameters("@id_casosponderacion").Value = id_casosponderacion


        Try

            sqlconexion.Open()
            DT = New DataTable
            Ad.Fill(DT)
            Ad.Dispose()
            sqlconexion.Close()

            If Not DT Is Nothing AndAlso DT.Rows.Count > 0 Then
                If DT.Rows(0).Item(0) = 1 Then
                    Return True
                ElseIf DT.Rows(0).Item(0) = -1 Then
                    mensaje = "no se lograron guardar las ponderaciones"
                End If
            Else
                mensaje = "no se lograron guardar las ponderaciones"
            End If

        Catch ex As Exception
            mensaje = "Ocurrió un error, favor de volver a intentar guardar"
        End Try

        If sqlconexion.State = ConnectionState.Open Then sqlconexion.Close()
        Ad.Dispose()
        Return False

    End Function

    ''' <summary>
    ''' Searches the student's kardex for a grade of the same cycle, period and exam type captured
    ''' under another group or professor. It returns a message naming whichever of the two differs,
    ''' and the first such row wins. Rows matching both group and professor are ignored, and ""
    ''' means no conflict. Group and professor are compared as untrimmed text, so padded values must
    ''' match exactly.
    ''' </summary>
    Public Function Tiene_Otra_Calificacion_Con_Otro_Grupo _
                (ByVal DT_Kardex As DataTable, ByVal clave_ciclo_escolar As String, _
                 ByVal periodo As String, ByVal claveGrupo As String, ByVal rpeProfesor As String, ByVal tipoExamen As ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA) As String

        If Not DT_Kardex Is Nothing AndAlso DT_Kardex.Rows.Count > 0 Then
            For i As Short = 0 To DT_Kardex.Rows.Count - 1
                ' Cycle and period are joined with "-" on both sides before comparing. The exam
                ' type cell is converted to text and then to a number before being compared with
                ' tipoExamen.
                If CStr(DT_Kardex.Rows(i).Item("clave_ciclo_escolar")) & "-" & CStr(DT_Kardex.Rows(i).Item("periodo")) = clave_ciclo_escolar & "-" & periodo AndAlso CDbl(CStr(DT_Kardex.Rows(i).Item("clave_tipo_examen"))) = tipoExamen Then

                    If CStr(DT_Kardex.Rows(i).Item("clave_grupo")) <> claveGrupo OrElse CStr(DT_Kardex.Rows(i).Item("rpe_profesor")) <> rpeProfesor Then

                        If CStr(DT_Kardex.Rows(i).Item("clave_grupo")) <> claveGrupo AndAlso CStr(DT_Kardex.Rows(i).Item("rpe_profesor")) <> rpeProfesor Then
                            Return "Tiene registrada la calificación: " & CStr(DT_Kardex.Rows(i).Item("calificacion")).Trim & ", en el grupo: " & CStr(DT_Kardex.Rows(i).Item("clave_grupo")).Trim & ", del profesor: " & CStr(DT_Kardex.Rows(i).Item("profesor")).Trim & ". Y no es posible capturar una nueva."

                        ElseIf CStr(DT_Kardex.Rows(i).Item("clave_grupo")) <> claveGrupo AndAlso CStr(DT_Kardex.Rows(i).Item("rpe_profesor")) = rpeProfesor Then
                            Return "Tiene registrada la calificación: " & CStr(DT_Kardex.Rows(i).Item("calificacion")).Trim & ", en el grupo: " & CStr(DT_Kardex.Rows(i).Item("clave_grupo")).Trim & ". Y no es posible capturar una nueva."

                        ElseIf CStr(DT_Kardex.Rows(i).Item("clave_grupo")) = claveGrupo AndAlso CStr(DT_Kardex.Rows(i).Item("rpe_profesor")) <> rpeProfesor Then
                            Return "Tiene registrada la calificación: " & CStr(DT_Kardex.Rows(i).Item("calificacion")).Trim & ", del profesor: " & CStr(DT_Kardex.Rows(i).Item("profesor")).Trim & ". Y no es posible capturar una nueva."
                        End If

                    End If
                End If
            Next
        End If

        Return ""

    End Function

    ''' <summary>
    ''' Gate before computing the weighting across groups. Missing grades or missing groups show an
    ''' error and return False. For DOS_PONDERACIONES and TRES_PONDERACIONES with different row
    ''' counts, groups in DT_GruposMaterias with no equal first-column value in
    ''' DT_GruposCalificaciones are listed, and the user decides. Equal counts, or any other
    ''' weighting type, return True without comparing the two sets.
    ''' </summary>
    Public Function Valida_Todos_Grupos_con_Calificaciones(ByVal DT_GruposMaterias As DataTable, _
                        ByVal DT_GruposCalificaciones As DataTable, _
                        ByVal OBJ_TIPO_PONDERACION As ComunesCalif.Comunes.TIPO_PONDERACION) As Boolean

        If DT_GruposCalificaciones Is Nothing OrElse DT_GruposCalificaciones.Rows.Count = 0 Then
            MessageBox.Show("NO es posible calcular la ponderación de calificaciones" & vbCrLf & vbCrLf & _
                                    "NO fueron encontradas calificaciones registradas.", _
                                    "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
        ElseIf DT_GruposMaterias Is Nothing OrElse DT_GruposMaterias.Rows.Count = 0 Then
            MessageBox.Show("NO es posible calcular la ponderación de calificaciones" & vbCrLf & vbCrLf & _
                                    "NO fueron encontrados grupos registrados.", _
                                    "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Else

            If OBJ_TIPO_PONDERACION = ComunesCalif.Comunes.TIPO_PONDERACION.DOS_PONDERACIONES OrElse _
                OBJ_TIPO_PONDERACION = ComunesCalif.Comunes.TIPO_PONDERACION.TRES_PONDERACIONES Then

                If DT_GruposCalificaciones.Rows.Count <> DT_GruposMaterias.Rows.Count Then
                    Dim grupos As String = ""
                    Dim encontrado As Boolean = False

                    For i As Short = 0 To DT_GruposMaterias.Rows.Count - 1
                        encontrado = False

                        For j As Short = 0 To DT_GruposCalificaciones.Rows.Count - 1
                            ' encontrado is not reset inside the inner loop, so any match among
                            ' the grade rows marks the group as present.
                            If DT_GruposMaterias.Rows(i).Item(0) = DT_GruposCalificaciones.Rows(j).Item(0) Then
                                encontrado = True
                            End If
                        Next

                        If encontrado = False Then
                            If grupos = "" Then
                                grupos = DT_GruposMaterias.Rows(i).Item(0).ToString
                            Else
                                grupos = grupos & ", " & DT_GruposMaterias.Rows(i).Item(0).ToString
                            End If
                        End If
                    Next

                    If MessageBox.Show("NO es posible calcular la PONDERACIÓN de calificaciones" & vbCrLf & vbCrLf & _
                                    "NO se encontraron los grupos " & grupos & " con calificaciones." & vbCrLf & vbCrLf & _
                                    vbCrLf & "¿ Aún así, desea que se calcule la PONDERACIÓN ? ", "AVISO", MessageBoxButtons.YesNo, _
                                    MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.Yes Then

                        Return True

                    End If
                Else
                    Return True
                End If
            Else
                Return True
            End If

        End If

        Return False

    End Function

    ''' <summary>
    ''' True only when every row holds a non-null, nonblank value at col_modificando. An empty grid
    ''' returns True, and any exception, such as a bad column index, returns False.
    ''' </summary>
    Public Function ValidarCamposCompletos(ByVal dgv_datos As DataGridView, ByVal col_modificando As Short, ByVal clavePlanEstudios As Short, ByVal claveCarrera As String) As Boolean
        Try
            For j As Short = 0 To dgv_datos.Rows.Count - 1
                If dgv_datos.Rows(j).Cells(col_modificando).Value Is DBNull.Value OrElse dgv_datos.Rows(j).Cells(col_modificando).Value Is Nothing OrElse dgv_datos.Rows(j).Cells(col_modificando).Value.ToString.Trim = "" Then
                    Return False
                End If
            Next
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Deletes a group's captured partial grades through a procedure that also takes log codes.
    ''' CommandTimeout is in seconds, so 4000 lets the procedure run for over an hour. The table is
    ''' returned unless its first cell is 0 or -1. Those codes, an empty result or a swallowed
    ''' exception all give Nothing.
    ''' </summary>
    Public Function Elimina_Calificaciones_CapturaCalificacionesParcialesXGrupo_BD(ByVal clave_unica As Short, ByVal clave_materia As String, ByVal clave_grupo As String, _
            ByVal clave_ciclo_escolar As String, ByVal periodo As String, ByVal id_estado_log As Short, ByVal id_proceso As String, ByVal modifico As String, _
            ByVal errror As String, ByVal id_logaplicacion As Short, ByVal id_logtipoproceso As Short, ByVal id_logtramite As Short, _
            ByVal id_logproceso As Short, ByVal id_logcalendario As Short, ByVal plan As Short, ByVal carrera As String, _
            ByVal generacion As Short, ByVal tipoExamen As Short, ByVal sqlconexion As SqlClient.SqlConnection) As DataTable

        Dim Ad As New SqlClient.SqlDataAdapter("Elimina_Calificaciones_CapturaCalificacionesParcialesXGrupo", sqlconexion)
        Dim DT As DataTable = Nothing

        Try
            Ad.SelectCommand.CommandType = CommandType.StoredProcedure
            Ad.SelectCommand.Parameters.Add("@clave_unica", SqlDbType.Int, 7)
            Ad.SelectCommand.Parameters("@clave_unica").Value = clave_unica
            Ad.SelectCommand.Parameters.Add("@clave_materia", SqlDbType.Int, 5)
            Ad.SelectCommand.Parameters("@clave_materia").Value = clave_materia
            Ad.SelectCommand.Parameters.Add("@clave_grupo", SqlDbType.Char, 3)
            Ad.SelectCommand.Parameters("@clave_grupo").Value = clave_grupo
            Ad.SelectCommand.Parameters.Add("@clave_ciclo_escolar", SqlDbType.Char, 9)
            Ad.SelectCommand.Parameters("@clave_ciclo_escolar").Value = clave_ciclo_escolar
            Ad.SelectCommand.Parameters.Add("@periodo", SqlDbType.Char, 2)
            Ad.SelectCommand.Parameters("@periodo").Value = periodo
            Ad.SelectCommand.Parameters.Add("@id_estado_log", SqlDbType.Int, 2)
            Ad.SelectCommand.Parameters("@id_estado_log").Value = id_estado_log
            Ad.SelectCommand.Parameters.Add("@id_proceso", SqlDbType.Char, 2)
            Ad.SelectCommand.Parameters("@id_proceso").Value = id_proceso
            Ad.SelectCommand.Parameters.Add("@modifico", SqlDbType.VarChar, 80)
            Ad.SelectCommand.Parameters("@modifico").Value = modifico
            Ad.SelectCommand.Parameters.Add("@errror", SqlDbType.VarChar, 200)
            Ad.SelectCommand.Parameters("@errror").Value = errror
            Ad.SelectCommand.Parameters.Add("@id_logaplicacion", SqlDbType.Int, 2)
            Ad.SelectCommand.Parameters("@id_logaplicacion").Value = id_logaplicacion
            Ad.SelectCommand.Parameters.Add("@id_logtipoproceso", SqlDbType.Int, 2)
            Ad.SelectCommand.Parameters("@id_logtipoproceso").Value = id_logtipoproceso
            Ad.SelectCommand.Parameters.Add("@id_logtramite", SqlDbType.Int, 2)
            Ad.SelectCommand.Parameters("@id_logtramite").Value = id_logtramite
            Ad.SelectCommand.Parameters.Add("@id_logproceso", SqlDbType.Int, 2)
            Ad.SelectCommand.Parameters("@id_logproceso").Value = id_logproceso
            Ad.SelectCommand.Parameters.Add("@id_logcalendario", SqlDbType.Int, 2)
            Ad.SelectCommand.Parameters("@id_logcalendario").Value = id_logcalendario
            Ad.SelectCommand.Parameters.Add("@plan", SqlDbType.Int, 4)
            Ad.SelectCommand.Parameters("@plan").Value = plan
            Ad.SelectCommand.Parameters.Add("@carrera", SqlDbType.Char, 3)
            Ad.SelectCommand.Parameters("@carrera").Value = carrera
            Ad.SelectCommand.Parameters.Add("@generacion", SqlDbType.Int, 4)
            Ad.SelectCommand.Parameters("@generacion").Value = generacion
            Ad.SelectCommand.Parameters.Add("@tipoExamen", SqlDbType.Int, 1)
            Ad.SelectCommand.Parameters("@tipoExamen").Value = tipoExamen
            Ad.SelectCommand.CommandTimeout = 4000

            sqlconexion.Open()
            DT = New DataTable
            Ad.Fill(DT)
            Ad.Dispose()
            sqlconexion.Close()

            If Not DT Is Nothing AndAlso DT.Rows.Count > 0 Then
                If DT.Rows(0).Item(0) = 0 OrElse DT.Rows(0).Item(0) = -1 Then
                Else
                    Return DT
                End If
            Else

            End If

        Catch ex As Exception
        End Try

        If sqlconexion.State = ConnectionState.Open Then sqlconexion.Close()
        Ad.Dispose()
        Return Nothing

    End Function

    Public Function ValidarCasosGrupoNoPublicado _
            (ByVal opcion As OPCION_CALIFICACION_NO_PUBLICADA, ByRef dgv_datos As DataGridView, _
             ByVal dtNoPublicadas As DataTable, ByVal celdaCalificacion As String, ByVal OBJ_COMUNES_CALIF As ComunesCalif.Comunes, _
             ByRef existen_calificaciones As Boolean, ByRef cargarDatosInicio As Boolean, _
             ByVal facultad As String, ByRef mensaje As String, ByVal clave_materia As String, ByVal clave_grupo As String, _
             ByVal clave_ciclo_escolar As String, ByVal periodo As String, ByVal grupoUsuario As String, ByVal plan As Short, _
             ByVal carrera As String, ByVal obj_tipo_examen As Short, ByVal cadena As String, ByVal ordinario As Boolean) As Boolean

        ' MOSTRAR_GUARDAR copies each unpublished grade into the matching student's grade cell. A
        ' read-only cell is unlocked for the write and relocked afterwards; cambio_readonly
        ' remembers whether to relock and is reset each time. Afterwards the method marks grades
        ' as present, skips the initial load and returns True.
        If opcion = OPCION_CALIFICACION_NO_PUBLICADA.MOSTRAR_GUARDAR Then

            Dim cambio_readonly As Boolean = False

            For j As Short = 0 To dgv_datos.Rows.Count - 1
                For l As Short = 0 To dtNoPublicadas.Rows.Count - 1
                    If dgv_datos.Rows(j).Cells("clave_unica").Value = dtNoPublicadas.Rows(l).Item("clave_unica") Then

                        If dgv_datos.Rows(j).Cells(celdaCalificacion).ReadOnly = True Then
                            cambio_readonly = True
                            dgv_datos.Rows(j).Cells(celdaCalificacion).ReadOnly = False
                        End If

                        dgv_datos.Rows(j).Cells(celdaCalificacion).Value = dtNoPublicadas.Rows(l).Item("calificacion")

                        If cambio_readonly = True Then
                            dgv_datos.Rows(j).Cells(celdaCalificacion).ReadOnly = True
                            cambio_readonly = False
                        End If

                        ' obj_tipo_examen = 1 = True evaluates left to right, so it equals
                        ' obj_tipo_examen = 1. For facultad "020" with an ordinario, reg_adm is
                        ' also filled from id_modalidad_sd through Regresa_CadenaTipoSD, with the
                        ' same unlock and relock.
                        If facultad = "020" AndAlso obj_tipo_examen = 1 = True AndAlso ordinario = True Then
                            If dgv_datos.Rows(j).Cells("reg_adm").ReadOnly = True Then
                                cambio_readonly = True
                                dgv_datos.Rows(j).Cells("reg_adm").ReadOnly = False
                            End If

                            dgv_datos.Rows(j).Cells("reg_adm").Value = OBJ_COMUNES_CALIF.Regresa_CadenaTipoSD(dtNoPublicadas.Rows(l).Item("id_modalidad_sd"))

                            If cambio_readonly = True Then
                                dgv_datos.Rows(j).Cells("reg_adm").ReadOnly = True
                                cambio_readonly = False
                            End If
                        End If

                    End If
                Next
            Next

            existen_calificaciones = True
            cargarDatosInicio = False

            Return True

        ElseIf opcion = OPCION_CALIFICACION_NO_PUBLICADA.ELIMINAR_CAPTURAR Then
            ' ELIMINAR_CAPTURAR deletes the group's partial grades with fixed log codes,
            ' clave_unica 0 and generacion 0, on a new connection built from cadena. The helper
            ' returns Nothing for result codes 0 and -1 as well as for errors and empty results,
            ' so those outcomes reach the final message. Only code 1 clears both flags and returns
            ' True.
            Dim DT As DataTable = Elimina_Calificaciones_CapturaCalificacionesParcialesXGrupo_BD(0, _
                clave_materia, clave_grupo, clave_ciclo_escolar, periodo, 4, "00", grupoUsuario, "Eliminadas de CapturaCalificacionesParciales", 2, 6, 0, 4, 0, _
                plan, carrera, 0, obj_tipo_examen, New SqlClient.SqlConnection(cadena))

            If Not DT Is Nothing AndAlso DT.Rows.Count > 0 Then
                If DT.Rows(0).Item(0) = 1 Then
                    existen_calificaciones = False
                    cargarDatosInicio = False
                    Return True
                ElseIf DT.Rows(0).Item(0) = 0 Then
                    mensaje = "No es posible capturar/modificar las calificaciones para este exámen." & vbCrLf & vbCrLf & _
                    "No fué posible borrar la información"
                ElseIf DT.Rows(0).Item(0) = -1 Then
                    mensaje = "No es posible capturar/modificar las calificaciones para este exámen." & vbCrLf & vbCrLf & _
                    "No fué posible realizar la eliminación, ocurrió un excepcion."
                End If
            Else
                mensaje = "No es posible capturar/modificar las calificaciones para este exámen." & vbCrLf & vbCrLf & _
                     "Existen calificaciones que no han sido publicadas por el profesor." & vbCrLf & vbCrLf & _
                     "Es necesario que las PUBLIQUE."
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Tells whether any grade is already in column col; the first nonblank, non-null cell returns
    ''' True. For facultad "009" with exam type 11, cells are not read. Every row is counted
    ''' instead, so the count equals the row count and the result is True, even for an empty grid.
    ''' </summary>
    Public Function HayCapturadas(ByVal _gridView_cal As DataGridView, ByVal tipoExamen As Short, ByVal facultad As String, ByVal col As Short) As Boolean

        Dim contador As Short = 0

        For j As Short = 0 To _gridView_cal.Rows.Count - 1

            If facultad = "009" AndAlso tipoExamen = 11 Then
                contador = contador + 1
            Else
                If _gridView_cal.Rows(j).Cells(col).Value IsNot DBNull.Value AndAlso _gridView_cal.Rows(j).Cells(col).Value <> "" Then

                    Return True

                End If
            End If

        Next

        If facultad = "009" AndAlso tipoExamen = 11 AndAlso contador = _gridView_cal.Rows.Count Then Return True

        Return False

    End Function

#End Region

#Region "BUSCAR_TIPO_EXAMEN PUBLICADO"

    Public Function Esta_Examen_Publicado_Parciales _
           (ByVal DS_DATOS As DataSet, ByVal tipo_examen As ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA, ByRef publicada_tmp As Boolean, _
            ByVal ordinario As Boolean) As Boolean

        'para precargar la información
        Select Case tipo_examen
            ' For the partial-average and individual-answer types, sets publicada_tmp and returns
            ' True when some student in table 0 has a row of that exam type in table 1. Any other
            ' type returns False. publicada_tmp is only ever set True, never cleared, and DS_DATOS
            ' must hold at least two tables.
            Case ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.PROMEDIO_PARCIAL, ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.PROMEDIO_PARCIAL_REDONDEO, ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.RESPUESTAS_INDIVIDUALES

                If Not DS_DATOS.Tables(0) Is Nothing AndAlso DS_DATOS.Tables(0).Rows.Count > 0 Then
                    For j As Integer = 0 To DS_DATOS.Tables(0).Rows.Count - 1
                        For k As Integer = 0 To DS_DATOS.Tables(1).Rows.Count - 1
                            If DS_DATOS.Tables(0).Rows(j).Item("clave_unica") = DS_DATOS.Tables(1).Rows(k).Item("clave_unica") AndAlso _
                                CInt(DS_DATOS.Tables(1).Rows(k).Item("clave_tipo_examen")) = tipo_examen Then

                                If tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.PROMEDIO_PARCIAL Then
                                    publicada_tmp = True
                                    Return True
                                ElseIf tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.PROMEDIO_PARCIAL_REDONDEO Then
                                    publicada_tmp = True
                                    Return True
                                ElseIf tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.RESPUESTAS_INDIVIDUALES Then
                                    publicada_tmp = True
                                    Return True
                                End If

                            End If
                        Next
                    Next
                End If

        End Select

        Return False

    End Function

    Public Function Esta_Examen_Publicado _
           (ByVal DS_DATOS As DataSet, ByVal tipo_examen As ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA, ByRef publicada As Boolean, _
            ByVal ordinario As Boolean) As Boolean

        Select Case tipo_examen
            ' For the ordinario, extraordinario, titulo and REG types, and only when ordinario is
            ' True, table 6 is matched against table 3. A match needs equal clave_unica,
            ' clave_materia_insertar equal to clave_materia, and the same exam type; it sets
            ' publicada and returns True. Indexing Tables(6) requires at least seven tables in
            ' DS_DATOS, and publicada is never cleared here.
            Case ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.ORDINARIO, ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.EXTRAORDINARIO, ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.TITULO, ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.REG
                If ordinario = True Then

                    If Not DS_DATOS.Tables(6) Is Nothing AndAlso DS_DATOS.Tables(6).Rows.Count > 0 Then
                        For j As Integer = 0 To DS_DATOS.Tables(6).Rows.Count - 1
                            For k As Integer = 0 To DS_DATOS.Tables(3).Rows.Count - 1
                                If DS_DATOS.Tables(6).Rows(j).Item("clave_unica") = DS_DATOS.Tables(3).Rows(k).Item("clave_unica") AndAlso _
                                    DS_DATOS.Tables(6).Rows(j).Item("clave_materia_insertar") = DS_DATOS.Tables(3).Rows(k).Item("clave_materia") AndAlso CInt(DS_DATOS.Tables(3).Rows(k).Item("clave_tipo_examen")) = tipo_examen Then

                                    publicada = True
                                    Return True
                                End If
                            Next
                        Next
                    End If

                End If
        End Select

        Return False

    End Function

    ''' <summary>
    ''' Appends an error line to the text box and returns that same box. For a row, the first line
    ''' joins clave_unica, cell 2 and the text, while later lines carry only clave_unica and the
    ''' text. Once the box contains TEXTO_NO_PONDERACION nothing more is appended, although an empty
    ''' box always takes the first entry.
    ''' </summary>
    Public Function Insertar_Tb_Error(ByVal tb_errores As TextBox, ByVal row As DataGridViewRow, ByVal texto As String) As TextBox

        If Not row Is Nothing Then
            If tb_errores.Text = "" Then
                tb_errores.Text = row.Cells("clave_unica").Value & " - " & row.Cells(2).Value & texto
            Else
                If Not tb_errores.Text.Contains(TEXTO_NO_PONDERACION) Then
                    tb_errores.Text = tb_errores.Text & vbCrLf & row.Cells("clave_unica").Value & " - " & texto
                End If
            End If
        Else
            If tb_errores.Text = "" Then
                tb_errores.Text = texto
            Else
                If Not tb_errores.Text.Contains(TEXTO_NO_PONDERACION) Then
                    tb_errores.Text = tb_errores.Text & vbCrLf & texto
                End If
            End If
        End If

        Return tb_errores

    End Function
#End Region

#Region "Calificaciones no definitivas"

    Public Function Actualiza_Fechas_AlumnosParciales_BD(ByVal clave_ciclo_escolar As String, ByVal periodo As String, _
      ByVal clave_materia As String, ByVal clave_grupo As String, ByVal obj_tipo_examen As Short, _
      ByVal modifico As String, ByRef errorr As String, ByVal no_clases_impartidas As Short, _
      ByVal fecha_aplicacion_examen As String, ByVal fecha_entrega_calificaciones As String, _
      ByVal conexion As String, ByVal tb_no_clases As TextBox, ByVal ordinario As Boolean) As ComunesCalif.Comunes.INSERCION

        Dim sqlconexion As New SqlClient.SqlConnection(conexion)
        Dim Ad As New SqlClient.SqlDataAdapter("Actualiza_Fechas_AlumnosParciales", sqlconexion)
        Dim DT As DataTable = Nothing

        Try


            Ad.SelectCommand.CommandType = CommandType.StoredProcedure
            Ad.SelectCommand.Parameters.Add("@clave_materia", SqlDbType.Int, 5)
            Ad.SelectCommand.Parameters("@clave_materia").Value = clave_materia
            Ad.SelectCommand.Parameters.Add("@clave_grupo", SqlDbType.Char, 3)
            Ad.SelectCommand.Parameters("@clave_grupo").Value = clave_grupo
            Ad.SelectCommand.Parameters.Add("@ciclo", SqlDbType.Char, 9)
            Ad.SelectCommand.Parameters("@ciclo").Value = clave_ciclo_escolar
            Ad.SelectCommand.Parameters.Add("@periodo", SqlDbType.Char, 2)
            Ad.SelectCommand.Parameters("@periodo").Value = periodo

            'Es como el mes_regu (GENERA LOS KARDEX CON EL NUMERO DE PARCIAL)

            Ad.SelectCommand.Parameters.Add("@no_parcial", SqlDbType.Int, 2)
            Ad.SelectCommand.Parameters("@no_parcial").Value = obj_tipo_examen

            Ad.SelectCommand.Parameters.Add("@modifico", SqlDbType.VarChar, 50)
            Ad.SelectCommand.Parameters("@modifico").Value = modifico
            Ad.SelectCommand.Parameters.Add("@fecha_modificacion", SqlDbType.DateTime)
            Ad.SelectCommand.Parameters("@fecha_modificacion").Value = Date.Now()
            Ad.SelectCommand.Parameters.Add("@no_clases", SqlDbType.Int, 3)
            ' The class count comes from the text box only for a non-ordinario exam. Non-numeric
            ' text throws in the conversion, is caught below and ends in NO_CONEXION.
            Ad.SelectCommand.Parameters("@no_clases").Value = Regresa_NOClasesImpartidas(ordinario, tb_no_clases)

            'Como el obj_tipo_examen *-3 (11 "parciales")

            Ad.SelectCommand.Parameters.Add("@clave_tipo_examen", SqlDbType.Int, 2)
            ' Types 9, 10 and 11 pass through unchanged, and any other partial number is sent as
            ' 8. Example: obj_tipo_examen 3 sends @no_parcial 3 with @clave_tipo_examen 8.
            Ad.SelectCommand.Parameters("@clave_tipo_examen").Value = IIf(obj_tipo_examen = 9 OrElse obj_tipo_examen = 10 OrElse obj_tipo_examen = 11, obj_tipo_examen, 8)
            Ad.SelectCommand.Parameters.Add("@fecha_aplicacion_examen", SqlDbType.DateTime)
            Ad.SelectCommand.Parameters("@fecha_aplicacion_examen").Value = CDate(fecha_aplicacion_examen)
            Ad.SelectCommand.Parameters.Add("@fecha_entrega_calificaciones", SqlDbType.DateTime)
            Ad.SelectCommand.Parameters("@fecha_entrega_calificaciones").Value = CDate(fecha_entrega_calificaciones)

            sqlconexion.Open()
            DT = New DataTable
            Ad.Fill(DT)
            Ad.Dispose()
            sqlconexion.Close()

            If Not DT Is Nothing AndAlso DT.Rows.Count > 0 Then
                If DT.Rows(0).Item(0) = 1 Then
                    Return ComunesCalif.Comunes.INSERCION.TODO_BIEN
                ElseIf DT.Rows(0).Item(0) = -1 Then
                    Return ComunesCalif.Comunes.INSERCION.ERROR
                End If
            Else
                Return ComunesCalif.Comunes.INSERCION.TODO_BIEN
            End If

        Catch ex As Exception
            errorr = ex.ToString
        End Try

        If sqlconexion.State = ConnectionState.Open Then sqlconexion.Close()
        Ad.Dispose()
        errorr = "NO se pudo conectar al SERVIDOR"
        Return ComunesCalif.Comunes.INSERCION.NO_CONEXION
    End Function


    ''' <summary>
    ''' Returns the class count typed in the box for a non-ordinario exam, converted to Short on
    ''' Return. An ordinario or an empty box gives 0. Non-numeric text throws to the caller.
    ''' </summary>
    Public Function Regresa_NOClasesImpartidas(ByVal ordinario As Boolean, ByVal tb_no_clases As TextBox) As Short
        If ordinario = False Then
            If Not tb_no_clases.Text Is Nothing AndAlso tb_no_clases.Text.Length <> 0 AndAlso tb_no_clases.Text <> "" Then
                Return tb_no_clases.Text
            End If
        End If
        Return 0
    End Function

#End Region


    ''' <summary>
    ''' Writes an inscription log entry through InsertaLogInscripciones5, with fixed log code values
    ''' plus the host name and address from RegresaNomnbreDireccion. CommandTimeout is in seconds,
    ''' so 20000 allows hours of work. The data set is returned when its first table has rows. An
    ''' empty first table or any swallowed exception returns Nothing.
    ''' </summary>
    Public Function InsertaLogInscripciones_BD(ByVal ciclo As String, ByVal periodo As String, ByVal cadena As String, _
            ByVal errror As String, ByVal plan As Short, ByVal carrera As String, _
            ByVal nombre_captura As String, ByVal clave_grupo As String, ByVal clave_materia As String, _
            ByVal generacion As Short) As DataSet

        Dim DS As DataSet = Nothing
        Dim sqlconexion As New SqlClient.SqlConnection(cadena)

        Dim Ad As New SqlClient.SqlDataAdapter("InsertaLogInscripciones5", sqlconexion)
        Ad.SelectCommand.CommandTimeout = 20000

        Ad.SelectCommand.Parameters.Add("@clave_unica", SqlDbType.Int, 7)
        Ad.SelectCommand.Parameters("@clave_unica").Value = 0
        Ad.SelectCommand.Parameters.Add("@clave_materia", SqlDbType.Int, 5)
        Ad.SelectCommand.Parameters("@clave_materia").Value = clave_materia
        Ad.SelectCommand.Parameters.Add("@clave_grupo", SqlDbType.Char, 3)
        Ad.SelectCommand.Parameters("@clave_grupo").Value = clave_grupo
        Ad.SelectCommand.Parameters.Add("@clave_ciclo_escolar", SqlDbType.Char, 9)
        Ad.SelectCommand.Parameters("@clave_ciclo_escolar").Value = ciclo
        Ad.SelectCommand.Parameters.Add("@periodo", SqlDbType.Char, 2)
        Ad.SelectCommand.Parameters("@periodo").Value = periodo
        Ad.SelectCommand.Parameters.Add("@id_estado_log", SqlDbType.Int, 2)
        Ad.SelectCommand.Parameters("@id_estado_log").Value = 4
        Ad.SelectCommand.Parameters.Add("@id_proceso", SqlDbType.Char, 2)
        Ad.SelectCommand.Parameters("@id_proceso").Value = "09"
        Ad.SelectCommand.Parameters.Add("@modifico", SqlDbType.VarChar, 80)
        Ad.SelectCommand.Parameters("@modifico").Value = nombre_captura
        Ad.SelectCommand.Parameters.Add("@errror", SqlDbType.VarChar, 200)
        Ad.SelectCommand.Parameters("@errror").Value = errror
        Ad.SelectCommand.Parameters.Add("@id_logaplicacion", SqlDbType.Int, 2)
        Ad.SelectCommand.Parameters("@id_logaplicacion").Value = 1
        Ad.SelectCommand.Parameters.Add("@id_logtipoproceso", SqlDbType.Int, 2)
        Ad.SelectCommand.Parameters("@id_logtipoproceso").Value = 6
        Ad.SelectCommand.Parameters.Add("@id_logproceso", SqlDbType.Int, 2)
        Ad.SelectCommand.Parameters("@id_logproceso").Value = 3
        Ad.SelectCommand.Parameters.Add("@id_logtramite", SqlDbType.Int, 2)
        Ad.SelectCommand.Parameters("@id_logtramite").Value = 1
        Ad.SelectCommand.Parameters.Add("@clave_ciclo_escolar_tramite", SqlDbType.Char, 9)
        Ad.SelectCommand.Parameters("@clave_ciclo_escolar_tramite").Value = ciclo
        Ad.SelectCommand.Parameters.Add("@periodo_tramite", SqlDbType.Char, 2)
        Ad.SelectCommand.Parameters("@periodo_tramite").Value = periodo
        Ad.SelectCommand.Parameters.Add("@id_logcalendario", SqlDbType.Int, 2)
        Ad.SelectCommand.Parameters("@id_logcalendario").Value = 3
        Ad.SelectCommand.Parameters.Add("@plan", SqlDbType.Int, 4)
        Ad.SelectCommand.Parameters("@plan").Value = plan
        Ad.SelectCommand.Parameters.Add("@carrera", SqlDbType.Char, 3)
        Ad.SelectCommand.Parameters("@carrera").Value = carrera
        Ad.SelectCommand.Parameters.Add("@generacion", SqlDbType.Int, 4)
        Ad.SelectCommand.Parameters("@generacion").Value = generacion


        Dim maquina As String = ""
        Dim ip As String = ""
        Dim otros As String = ""

        RegresaNomnbreDireccion(maquina, ip)

        Ad.SelectCommand.Parameters.Add("@dir", SqlDbType.VarChar, 40)
        Ad.SelectCommand.Parameters("@dir").Value = ip

        Ad.SelectCommand.Parameters.Add("@maquina", SqlDbType.VarChar, 120)
        Ad.SelectCommand.Parameters("@maquina").Value = maquina

        Ad.SelectCommand.Parameters.Add("@otros", SqlDbType.VarChar, 180)
        Ad.SelectCommand.Parameters("@otros").Value = otros

        ' CommandType can be set after the parameters; it only has to be in place before Fill runs
        ' the command.
        Ad.SelectCommand.CommandType = CommandType.StoredProcedure

        Try
            sqlconexion.Open()                ' GUARDAR EN EL Log_DatosCalificacionesParciales_Servidor_Local
            DS = New DataSet
            Ad.Fill(DS)
            If DS.Tables(0).Rows.Count > 0 Then

                sqlconexion.Close()
                Ad.Dispose()
                Ad = Nothing
                Return DS

            End If
        Catch ex As Exception
        End Try

        If sqlconexion.State = ConnectionState.Open Then sqlconexion.Close()
        Ad.Dispose()
        Ad = Nothing
        Return Nothing
    End Function

    ''' <summary>
    ''' Fills in the host name and the last address DNS lists for it. A failure, such as an empty
    ''' address list that makes the index -1, is swallowed and leaves whatever was already assigned.
    ''' </summary>
    Private Sub RegresaNomnbreDireccion(ByRef maquina As String, ByRef ip As String)
        Try
            maquina = System.Net.Dns.GetHostName
            Dim datos_maquina As System.Net.IPHostEntry = System.Net.Dns.GetHostEntry(maquina)
            ip = Convert.ToString(datos_maquina.AddressList(datos_maquina.AddressList.Length - 1))
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Counts every pairing of a key in lclave_materia with an equal clave_materia row, and returns
    ''' True when the count equals the number of keys. For distinct keys and rows, that means every
    ''' key appears in the table. A key found in two rows counts twice and can offset a missing key,
    ''' and an empty key list returns True.
    ''' </summary>
    Public Function verificaSiEs1Examen(ByVal DT_materias1examen As DataTable, ByVal lclave_materia As ArrayList) As Boolean
        Dim contador As Short = 0

        If Not lclave_materia Is Nothing Then
            For i As Short = 0 To lclave_materia.Count - 1
                If Not DT_materias1examen Is Nothing AndAlso DT_materias1examen.Rows.Count > 0 Then
                    For j As Integer = 0 To DT_materias1examen.Rows.Count - 1
                        If lclave_materia(i).ToString = DT_materias1examen.Rows(j).Item("clave_materia") Then
                            contador = contador + 1
                        End If
                    Next
                End If
            Next
        End If

        If contador = lclave_materia.Count Then Return True

        Return False

    End Function

#End Region

#End Region

#End Region

    ''' <summary>
    ''' Result of Inserta_Kardex_BD; NO_INSERTADA also covers swallowed exceptions and unexpected
    ''' procedure answers.
    ''' </summary>
    Public Enum TIPOS_INSERCION_CAL
        NO_INSERTADA = 0
        INSERTADA = 1
    End Enum

    ''' <summary>
    ''' Writes (or rewrites) the student's kardex grade of the exam (1 ordinario, 2 extraordinario,
    ''' 3 titulo) for the subject, taken from the grid row's column of that exam; passed when 6 or more.
    ''' </summary>
    Public Function Inserta_Kardex_BD(ByVal ciclo As String, ByVal periodo As String, ByVal clave_materia As String, ByVal clave_grupo As String, ByVal examen As ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA, ByVal rpe_profesor As String, ByVal no_acta As String, ByVal captura_calificacion As String, ByVal calificaciones As Short, ByVal renglon As DataGridViewRow, ByVal sTablaMateria As String, ByVal contador_promedios As Short, ByVal id_tipo_modalidad As Short, ByVal ordinario As Boolean, ByVal clave_grado As Char, ByVal facultad As String, ByVal cve_plan_estudios As Short, ByVal cve_carrera As String, ByVal generacion As Short, ByVal fecha_acta As String, ByVal fecha_entrega_calificaciones As String, ByVal fecha_aplicacion_examen As String, ByVal OBJ_COMUNES_CALIF As ComunesCalif.Comunes, ByVal es_servicio_social As Boolean, ByVal cadena As String, ByVal sumar_indice_examenes As Short, ByVal plan As Short, ByVal carrera As String, ByVal area_materia As Integer, ByVal nivel_servicio_social As Short, ByVal nivel_materia As Short, ByVal mes As Short, ByVal redondear As Boolean) As TIPOS_INSERCION_CAL
        ' The grid column holding the grade follows the exam: MEDICINA_TITULO reads "titulo",
        ' MEDICINA_EXTRAORDINARIO reads "extraordinario", and anything else reads "ordinario".
        ' Convert.ToString turns a DBNull or Nothing cell into "" before Trim, so blank grades do
        ' not throw.
        Dim calificacion As String = Convert.ToString(renglon.Cells(If(examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.MEDICINA_TITULO, "titulo", If(examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.MEDICINA_EXTRAORDINARIO, "extraordinario", "ordinario"))).Value).Trim()
        Dim sqlconexion As New SqlClient.SqlConnection(cadena)
        Dim Ad As New SqlClient.SqlDataAdapter("Inserta_Kardex", sqlconexion)
        Ad.SelectCommand.CommandType = CommandType.StoredProcedure
        Ad.SelectCommand.Parameters.Add("@clave_unica", SqlDbType.Int, 7).Value = renglon.Cells("clave_unica").Value
        Ad.SelectCommand.Parameters.Add("@clave_materia", SqlDbType.Int, 5).Value = clave_materia
        Ad.SelectCommand.Parameters.Add("@clave_grupo", SqlDbType.Char, 3).Value = clave_grupo
        Ad.SelectCommand.Parameters.Add("@ciclo", SqlDbType.Char, 9).Value = ciclo
        Ad.SelectCommand.Parameters.Add("@periodo", SqlDbType.Char, 2).Value = periodo
        Ad.SelectCommand.Parameters.Add("@rpe", SqlDbType.Int, 5).Value = rpe_profesor
        Ad.SelectCommand.Parameters.Add("@clave_tipo_examen", SqlDbType.Int, 2).Value = CShort(examen)
        Ad.SelectCommand.Parameters.Add("@calificacion", SqlDbType.Char, 4).Value = calificacion
        ' "A" requires numeric text worth 6 or more. Everything else, including "5.9", "NP" or a
        ' blank, is written as "R", the state EstaReprobado_Extraordinario later looks for.
        Ad.SelectCommand.Parameters.Add("@estado_materia", SqlDbType.Char, 1).Value = If(IsNumeric(calificacion) AndAlso Val(calificacion) >= 6, "A", "R")
        Ad.SelectCommand.Parameters.Add("@cve_plan_estudios", SqlDbType.Int, 4).Value = cve_plan_estudios
        Ad.SelectCommand.Parameters.Add("@cve_carrera", SqlDbType.Char, 3).Value = cve_carrera
        Ad.SelectCommand.Parameters.Add("@generacion", SqlDbType.Int, 4).Value = generacion
        Ad.SelectCommand.Parameters.Add("@numero_acta", SqlDbType.VarChar, 6).Value = no_acta
        ' Dates that IsDate rejects are sent as DBNull instead of throwing in the conversion.
        Ad.SelectCommand.Parameters.Add("@fecha_acta", SqlDbType.DateTime).Value = If(IsDate(fecha_acta), CType(fecha_acta, Date), DBNull.Value)
        Ad.SelectCommand.Parameters.Add("@fecha_aplicacion_examen", SqlDbType.DateTime).Value = If(IsDate(fecha_aplicacion_examen), CType(fecha_aplicacion_examen, Date), DBNull.Value)
        Ad.SelectCommand.Parameters.Add("@fecha_entrega_calificaciones", SqlDbType.DateTime).Value = If(IsDate(fecha_entrega_calificaciones), CType(fecha_entrega_calificaciones, Date), DBNull.Value)
        Ad.SelectCommand.Parameters.Add("@modifico", SqlDbType.VarChar, 50).Value = captura_calificacion
        Try
            Dim DT As New DataTable
            ' The connection is not opened here; because it starts closed, Fill opens it and
            ' closes it again itself.
            Ad.Fill(DT)
            ' Only a first cell of 1 counts as inserted. Other codes, an empty table or a
            ' swallowed exception give NO_INSERTADA, and the Finally disposes the adapter on every
            ' path.
            If DT.Rows.Count > 0 AndAlso DT.Rows(0).Item(0) = 1 Then Return TIPOS_INSERCION_CAL.INSERTADA
        Catch ex As Exception
        Finally
            Ad.Dispose()
        End Try
        Return TIPOS_INSERCION_CAL.NO_INSERTADA
    End Function

End Module
