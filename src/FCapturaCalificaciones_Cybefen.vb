' Holds the class-level state of a Windows Forms form: a SQL connection, key strings, data tables
' and data sets, validation and common-helper objects, flags and counters. It also overrides
' Dispose so the designer's component container is released before the base form cleans up. The
' methods that read and change these fields live in other parts of the partial class.
Imports System.Data
Imports System.Data.Sql
Imports System.Data.SqlClient

Imports System.Security.Cryptography

Imports System.Net.Mail
Imports System.Net.Security

Imports ComunesCalif
Imports Valida_Datos_Calificaciones

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FCapturaCalificaciones_Cybefen
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally makes MyBase.Dispose run even if disposing the components throws, so the
        ' form's own handle and resources are still released.
        Try
            ' Components are disposed only on an explicit Dispose (disposing True), not from the
            ' finalizer. The Nothing check covers a form whose designer created no container.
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
    ''' Dim at class level makes these fields Private. String fields start as Nothing, not empty,
    ''' until some method assigns them.
    ''' </summary>
    Dim clave_ciclo_escolar, periodo As String
    Dim clave_materia, clave_grupo, rpe_profesor As String
    Dim captura_calificacion As String
    Dim sqlconexion As SqlConnection
    Dim area_materia As Integer

    Dim obj_areas As AREAS

    ''' <summary>
    ''' Short fields, 16-bit, hold values from -32768 to 32767 and start at 0.
    ''' </summary>
    Dim col_modificando As Short
    Dim ren_modificando As Short

    ''' <summary>
    ''' Boolean fields start False until set.
    ''' </summary>
    Dim iniciar_validacion As Boolean

    Dim obj_tipo_examen As Short
    Dim salirr As Comunes.SALIDA
    Dim invalidar As Boolean

    Dim modifico As Boolean
    Dim no_clases_impartidas As Short
    Dim obj_tipo_validacion As Comunes.TIPO_VALIDACION
    Dim no_clases_p1 As Short
    Dim mostrar_dialogo As Boolean

    'para las inscripciones
    Dim DT_Inscripciones As DataTable
    'para el registro de las faltas
    Dim DT_Faltas As DataTable
    'para tener los datos del grupo
    Dim ds_datos As DataSet


    Dim departamento As Short
    Dim nivel_servicio_social As Short
    Dim nivel_materia As Short
    Dim parcialesxmateria As Short
    Dim sumar_indice_examenes As Short
    Dim ordinario As Boolean

    Dim carrera As String
    Dim plan As Short
    Dim facultad As String

    Dim sumar_reg_administrativo As Short
    Dim OBJ_COMUNES_CALIF As Comunes
    Dim clave_grado As Char
    Dim columna_activa_habilitada As Short
    Dim suma_extra_medicina As Short
    Dim ocultar_columnas As Boolean
    Dim lponderacion As ArrayList

    Dim OBJ_VALIDA_CALIFICACIONES As Validar

    'Para saber cuales son las calificaciones originales (que se tienen al inicio)
    Dim lista_calificaciones_inicial As ArrayList
    Dim DT_plan_estudios As DataTable
    Dim DT_fechas_ciclo_escolar As DataTable

    Dim publicada As Boolean
    Dim publicada_promedio_parcial As Boolean
    Dim publicada_parcial_ordinario As Boolean

    Dim existen_parciales As Comunes.HAY_PARCIALES
    Dim obj_caso_ponderacion As Comunes.CASOS_PONDERACION


    Dim obj_FpreguntaOrdinario As FpreguntaOrdinario
    Dim obj_estado_programa As Comunes.ESTADO_PROGRAMA

    Dim lista_correcciones As ArrayList



    Dim clave_tipo_examen_modificar As Comunes.TIPOSEXAMEN_MEDICINA
    Dim columna_examen_modificar As Short

    Dim DT_Ingles As DataTable


    Dim contador_guardado As Short

    Dim bandera_es_servicio_social As Boolean
    Dim lPonderaciones_Grupos_Anteriores As ArrayList


    'Para calificaciones
    Dim DS_CalificacionesAlumnos As DataSet


    ''' <summary>
    ''' Date fields are value types and hold Date's minimum value until assigned.
    ''' </summary>
    Dim fecha_aplicacion_inicial As Date
    Dim fecha_entrega_inicial As Date
    Dim actaInicial As String

    Dim regresa As Boolean
    Dim listaValoresPromedioParcialAntes As List(Of PromedioParcialAntesModificar)
    ''' <summary>
    ''' With no As clause, this field is typed Object and starts as Nothing.
    ''' </summary>
    Dim EntraCorregir
    Dim esta_escrito_sd As Boolean
    Dim habilito_modificar As Boolean

End Class
