' Holds the disposal logic and the private state of a Windows Forms form: the designer's component
' container, a SQL Server connection, DataTables and DataSets, and scalar fields for keys,
' counters and flags. Dispose releases the designer components before handing off to the base
' Form.
Imports System.Diagnostics
Imports ComunesCalif.Comunes

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FCapturaCalificaciones_Brasatro
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes the base Form's Dispose run even if releasing the components throws.
        Try
            ' When disposing is False the call comes from finalization, so managed components are
            ' left alone; components stays Nothing if the designer added none.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' String fields start as Nothing, not an empty string, until they are assigned.
    ''' </summary>
    Private clave_ciclo_escolar As String
    Private periodo As String
    Private clave_materia As String
    Private clave_grupo As String
    Private rpe_profesor As String
    Private captura_calificacion As String
    Private sqlconexion As SqlClient.SqlConnection
    Private area_materia As Integer
    Private obj_areas As AREAS
    ''' <summary>
    ''' Int16 fields hold -32768 to 32767, so anything assigned to them must fit that range.
    ''' </summary>
    Private col_modificando As Int16
    Private ren_modificando As Int16
    Private iniciar_validacion As Boolean
    Private obj_tipo_examen As Int16
    Private invalidar As Boolean
    Private modifico As Boolean
    Private no_clases_impartidas As Int16
    Private obj_tipo_validacion As TIPO_VALIDACION
    Private no_clases_p1 As Int16
    Private mostrar_dialogo As Boolean
    Private DT_Inscripciones As DataTable
    Private DT_Faltas As DataTable
    Private ds_datos As DataSet
    Private departamento As Int16
    Private nivel_servicio_social As Int16
    Private nivel_materia As Int16
    Private parcialesxmateria As Int16
    Private sumar_indice_examenes As Int16
    Private ordinario As Boolean
    Private carrera As String
    Private plan As Int16
    Private facultad As String
    Private sumar_reg_administrativo As Int16
    Private clave_grado As Char
    Private columna_activa_habilitada As Int16
    Private suma_extra_medicina As Int16
    Private ocultar_columnas As Boolean
    ''' <summary>
    ''' ArrayList items are stored as Object and must be cast back to their real type when read.
    ''' </summary>
    Private lponderacion As ArrayList

    Private OBJ_VALIDA_CALIFICACIONES As Valida_Datos_Calificaciones.Validar
    Private lista_calificaciones_inicial As ArrayList
    Private DT_plan_estudios As DataTable
    Private DT_fechas_ciclo_escolar As DataTable
    Private existen_parciales As HAY_PARCIALES
    Private obj_caso_ponderacion As CASOS_PONDERACION
    Private lista_correcciones As ArrayList
    Private clave_tipo_examen_modificar As TIPOSEXAMEN_MEDICINA
    Private columna_examen_modificar As Int16
    Private DT_Ingles As DataTable
    Private bandera_es_servicio_social As Boolean
    Private lPonderaciones_Grupos_Anteriores As ArrayList
    Private DS_CalificacionesAlumnos As DataSet
    ''' <summary>
    ''' Date fields start at Date.MinValue until assigned, so an unset value is still a valid Date.
    ''' </summary>
    Private fecha_aplicacion_inicial As Date
    Private fecha_entrega_inicial As Date
    Private actaInicial As String

End Class
