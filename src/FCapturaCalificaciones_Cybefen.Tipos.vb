Imports ComunesCalif.Comunes
Imports System.Windows.Forms.DataGridView

Partial Public Class FCapturaCalificaciones_Cybefen
    Inherits System.Windows.Forms.Form

#Region "Parameters"

    'parametros recibidos del formulario request o cumplimiento
    'apuntador a tipos de examenes para verificar que no se suban los extra,ton titulo desde el sistema

    'defini las variables a utilizar de alcance global

#End Region
#Region "Enums"
    Public Enum INSERCION As Integer
        BIEN = 1
        MAL = 2
        EXTRAMAL = 3
    End Enum

    Enum TVERIFICAR_EXAM
        EXAMEN_EXTRA = 0
        EXTRA_POND = 1
        TITULO = 2
    End Enum

    'marca el nivel de la materia
    Enum AREAS As Integer
        OTRA = -1
        DUI = 4
        SS = 5
    End Enum
    'tipo de examen que se va a insertar
    Enum TIPO_EXAMEN_EXISTE As Integer
        PP = 1
        PO = 2
        O = 3
        OTRO = 4
    End Enum

#End Region

    ''' <summary>
    ''' For each grid row, every enrollment with the same clave_unica is matched and the grade is
    ''' inserted again for each subject resolved in that student's plan. The same grid object that
    ''' came in is returned.
    ''' </summary>
    Private Function EliminarCalificacionesKardex_x_Correccion(dgv_datos As DataGridView, fecha_entrega_calificaciones As String, no_acta As String, fecha_captura_acta As String, obj_tipo_examen As TIPOSEXAMEN_MEDICINA, clave_ciclo_escolar As String, periodo As String, clave_grupo As String, rpe_profesor As String, captura_calificacion As String, ordinario As Boolean, redondear As Boolean) As DataGridView
        ' These counters are declared once for the whole method. They carry over across all
        ' students and subjects rather than starting again for each row.
        Dim numero_registros As Short = 0
        Dim x_materia_kardex As Short = 0
        Dim contador_promedios As Short = 0
        Dim numero_faltas As Short = 0
        Dim DT_Kardex_Materia As DataTable = Nothing
        'variable usada para verificar en que tabla se obtendra si existe la materia
        Dim sTablaMateria As [String] = ""

        ' The Short counter limits the loop to 32767 rows. A larger grid overflows the index.
        For j As Short = 0 To dgv_datos.Rows.Count() - 1


            ' examen starts again from the exam type passed in for each grid row.
            Dim examen As Short = obj_tipo_examen
            Dim tipo_calificacion As String = ""
            Dim err As String = ""
            Dim existe_kardex As New ArrayList
            Dim modalidad As String = ""
            Dim DT_AplicaDepartamental As New ArrayList
            Dim DT_AplicaInterno As New ArrayList

            ' Every matching enrollment row is processed. A student who appears twice in
            ' DT_Inscripciones goes through the insertion twice.
            For i As Short = 0 To DT_Inscripciones.Rows.Count() - 1


                'si son iguales
                If DT_Inscripciones.Rows(i)("clave_unica") = CStr(dgv_datos.Rows(j).Cells("clave_unica").Value) Then


                    ' This overwrites the form-level DT_plan_estudios with the plan of the
                    ' enrollment being processed.
                    DT_plan_estudios = OBJ_COMUNES_CALIF.Consulta_MateriasxPlaneEstudio_TE(DT_Inscripciones.Rows(i)("cve_carrera"), DT_Inscripciones.Rows(i)("cve_plan_estudios"), My.Settings.conexion)


                    'validar si la materia se le revalido
                    If DT_Inscripciones.Rows(i)("id_tipo_modalidad") = 5 OrElse DT_Inscripciones.Rows(i)("id_tipo_modalidad") = 6 Then

                        'en existe_kardex estan contenidas las materias revalidadas
                        existe_kardex = OBJ_COMUNES_CALIF.Regresa_Lista_Materias_Revalidadas(DT_Inscripciones.Rows(i)("clave_unica"), clave_materia, clave_grupo, My.Settings.conexion, modalidad, clave_ciclo_escolar, periodo, DT_Inscripciones.Rows(i)("cve_carrera"), DT_Inscripciones.Rows(i)("id_tipo_modalidad"), IIf(DT_Inscripciones.Rows(i)("cve_plan_estudios") >= plan, 1, 0), DT_Inscripciones.Rows(i)("generacion"), DT_Inscripciones.Rows(i)("cve_plan_estudios"), plan, DT_AplicaDepartamental)

                        ' When no revalidated subject comes back, the captured subject is used, so
                        ' the loop below still runs once.
                        If existe_kardex.Count = 0 Then
                            existe_kardex.Add(clave_materia)
                        End If

                    Else

                        ' A student who is not revalidated only has the subject being captured.
                        existe_kardex.Add(clave_materia)

                    End If


                    'RECORREMOS EL ARRAYLIST CON TODAS LAS MATERIAS A QUIENES SE LES VA A  LA CALIFICACION SI TIENEN SU ENSABLEJE CON LA MATERIA QUE SE ESTA CAPTURANDO.
                    For k As Short = 0 To existe_kardex.Count() - 1


                        'OBTENER LA CLAVE DE MATERIA DEL PLAN DE ESTUDIOS DEL ALUMNO ASI SEA GUATEMALA U OPCIONAL:
                        Dim clave_materia_alumno As String = OBJ_COMUNES_CALIF.RegresaMateriaPlanEstudios(existe_kardex(k), DT_Inscripciones.Rows(i), DT_plan_estudios)

                        ' An empty key means the subject is not in this student's plan, so nothing
                        ' is inserted for it.
                        If clave_materia_alumno <> "" Then 'SI EXISTE LA CLAVE EN EL KARDEX

                            'Obtiene promedios kardex BD
                            DT_Kardex_Materia = OBJ_COMUNES_CALIF.RegresaMateriaKardex_x_ClaveUnica_BD(DT_Inscripciones.Rows(i)("clave_unica"), clave_materia_alumno, DT_Inscripciones.Rows(i)("cve_carrera"), DT_Inscripciones.Rows(i)("cve_plan_estudios"), DT_Inscripciones.Rows(i)("generacion"), My.Settings.conexion, "")
                            ' Locals declared without an initialiser inside a loop keep their
                            ' value from the previous pass in VB. A subject therefore starts with
                            ' the previous subject's values unless the call below overwrites them.
                            Dim Calificaciones As Short
                            Dim calificacion As Short


                            'sacamos la calificacion a insertar y hacemos las verificaciones 
                            OBJ_COMUNES_CALIF.Regresa_Datos_Necesarios_Kardex(DT_Inscripciones.Rows(i)("clave_unica"), clave_materia_alumno, clave_ciclo_escolar, periodo, My.Settings.conexion, 1, DT_Inscripciones.Rows(i)("cve_carrera"), DT_Inscripciones.Rows(i)("cve_plan_estudios"), Calificaciones, calificacion, False, parcialesxmateria, DT_Inscripciones.Rows(i)("generacion"), numero_faltas, DT_Faltas, x_materia_kardex, sumar_indice_examenes, obj_tipo_examen, examen, contador_promedios)

                            'insercion en el kardex
                            Dim res As TIPOS_INSERCION_CAL = Compartida.Inserta_Kardex_BD(clave_ciclo_escolar, periodo, clave_materia_alumno, clave_grupo, CType(examen, TIPOSEXAMEN_MEDICINA), rpe_profesor, no_acta, captura_calificacion, Calificaciones, dgv_datos.Rows(j), sTablaMateria, contador_promedios, DT_Inscripciones.Rows(i)("id_tipo_modalidad"), ordinario, clave_grado, facultad, DT_Inscripciones.Rows(i)("cve_plan_estudios"), DT_Inscripciones.Rows(i)("cve_carrera"), DT_Inscripciones.Rows(i)("generacion"), fecha_captura_acta, fecha_entrega_calificaciones, "", OBJ_COMUNES_CALIF, bandera_es_servicio_social, My.Settings.conexion, sumar_indice_examenes, plan, carrera, area_materia, nivel_servicio_social, nivel_materia, 5, redondear)

                        End If


                    Next

                End If
            Next
        Next

        Return dgv_datos
    End Function


    ''' <summary>
    ''' This is a value type, so assigning it or passing it ByVal gives a copy. Changes to the copy
    ''' do not reach the original.
    ''' </summary>
    Public Structure DAT_CALIF

        Public calif As String
        Public examen As Short
        Public parcial As Short
        Public fecha_acta As String
        Public modalidad As Short

        Public Sub New(ByVal calif1 As String, ByVal examen1 As Short, ByVal parcial1 As Short, ByVal fecha1 As String, ByVal modalidad1 As Short)


            Me.calif = calif1
            Me.examen = examen1
            Me.parcial = parcial1
            Me.fecha_acta = fecha1
            Me.modalidad = modalidad1

        End Sub

    End Structure


End Class 'finaliza class
