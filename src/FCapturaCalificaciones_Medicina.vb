' Holds the designer half of a Windows Forms form, plus the form's private state. Dispose frees
' the designer's component container and then the base form. The controls are WithEvents fields: a
' grid, buttons, text boxes, date pickers, check boxes, group boxes, labels and a picture box. The
' "Variables" region holds string keys, Short counters and indices, Boolean flags, DataTable and
' DataSet holders, ArrayLists and values of AREAS, SALIDA and similar imported types. No field is
' initialized here, so each starts at its type's default.
Imports ComunesCalif
Imports ComunesCalif.Comunes
Imports Valida_Datos_Calificaciones

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FCapturaCalificaciones_Medicina
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base Form disposal run even if disposing the container
        ' throws, so the window handle and child controls are still released.
        Try
            ' disposing is False on the finalizer path, where other managed objects must not be
            ' touched. components is Nothing when the designer created no container.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The base disposal also disposes every control in the form's Controls collection, so
            ' the fields below need no separate release.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses in the rest of the class attach to this grid. Assigning a
    ''' new instance to the field moves those handlers to it.
    ''' </summary>
    Friend WithEvents dgv_datos As System.Windows.Forms.DataGridView
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents b_ordinario As System.Windows.Forms.Button
    Friend WithEvents lab_no_acta As System.Windows.Forms.Label
    Friend WithEvents tb_no_acta As System.Windows.Forms.TextBox
    Friend WithEvents lab_fecha_aplicacion As System.Windows.Forms.Label
    Friend WithEvents dtp_fecha_aplicacion As System.Windows.Forms.DateTimePicker
    Friend WithEvents b_salir As System.Windows.Forms.Button
    Friend WithEvents lab_guardando As System.Windows.Forms.Label
    Friend WithEvents b_cancelar As System.Windows.Forms.Button
    Friend WithEvents lab_materia As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lab_profesor As System.Windows.Forms.Label
    Friend WithEvents lab_horario As System.Windows.Forms.Label
    Friend WithEvents gb_no_clases As System.Windows.Forms.GroupBox
    Friend WithEvents lab_no_clases As System.Windows.Forms.Label
    Friend WithEvents chb_no_faltas As System.Windows.Forms.CheckBox
    Friend WithEvents tb_no_clases As System.Windows.Forms.TextBox
    Friend WithEvents gb_ordinario As System.Windows.Forms.GroupBox
    Friend WithEvents b_calcular As System.Windows.Forms.Button
    Friend WithEvents tb_errores As System.Windows.Forms.TextBox
    Friend WithEvents lab_errores As System.Windows.Forms.Label
    Friend WithEvents b_ver_parciales As System.Windows.Forms.Button
    Friend WithEvents lab_titulo As System.Windows.Forms.Label
    Friend WithEvents pb_logotipo As System.Windows.Forms.PictureBox
    Friend WithEvents b_prom_parcial As System.Windows.Forms.Button
    Friend WithEvents gb_guardar As System.Windows.Forms.GroupBox
    Friend WithEvents chb_no_acta As System.Windows.Forms.CheckBox
    Friend WithEvents dtp_fecha_entrega As System.Windows.Forms.DateTimePicker
    Friend WithEvents lab_fecha_entrega As System.Windows.Forms.Label
    Friend WithEvents b_corregir As System.Windows.Forms.Button

#Region "Variables"
    Private clave_ciclo_escolar As String
    Private periodo As String
    Private clave_materia As String
    Private clave_grupo As String
    Private rpe_profesor As String
    Private captura_calificacion As String
    Private sqlconexion As System.Data.SqlClient.SqlConnection
    Private area_materia As Integer
    Private obj_areas As AREAS
    ''' <summary>
    ''' col_modificando and ren_modificando are Short, while DataGridView indices are Integer.
    ''' Storing an index above 32767 here raises an OverflowException.
    ''' </summary>
    Private col_modificando As Short
    Private ren_modificando As Short
    Private iniciar_validacion As Boolean
    Private obj_tipo_examen As Short
    Private salirr As SALIDA
    Private invalidar As Boolean
    Private modifico As Boolean
    Private no_clases_impartidas As Short
    Private obj_tipo_validacion As TIPO_VALIDACION
    Private no_clases_p1 As Short
    Private mostrar_dialogo As Boolean
    ''' <summary>
    ''' DataTable and DataSet fields start as Nothing and must be assigned before their rows or
    ''' tables are read.
    ''' </summary>
    Private DT_Inscripciones As DataTable
    Private DT_Faltas As DataTable
    Private ds_datos As DataSet
    Private departamento As Short
    Private nivel_servicio_social As Short
    Private nivel_materia As Short
    Private parcialesxmateria As Short
    Private sumar_indice_examenes As Short
    Private ordinario As Boolean
    Private carrera As String
    Private plan As Short
    Private facultad As String
    Private sumar_reg_administrativo As Short
    Private OBJ_COMUNES_CALIF As Comunes
    ''' <summary>
    ''' A Char holds one UTF-16 code unit and defaults to Chr(0) until assigned.
    ''' </summary>
    Private clave_grado As Char
    Private columna_activa_habilitada As Short
    Private suma_extra_medicina As Short
    Private ocultar_columnas As Boolean
    ''' <summary>
    ''' ArrayList items are typed Object, so values read back need a cast to their real type.
    ''' </summary>
    Private lponderacion As ArrayList
    Private OBJ_VALIDA_CALIFICACIONES As Valida_Datos_Calificaciones.Validar
    Private lista_calificaciones_inicial As ArrayList
    Private DT_plan_estudios As DataTable
    Private DT_fechas_ciclo_escolar As DataTable
    Private publicada As Boolean
    Private publicada_promedio_parcial As Boolean
    Private publicada_parcial_ordinario As Boolean
    Private existen_parciales As HAY_PARCIALES
    Private obj_caso_ponderacion As CASOS_PONDERACION
    Private obj_FpreguntaOrdinario As FpreguntaOrdinario
    Private obj_estado_programa As ESTADO_PROGRAMA
    Private lista_correcciones As ArrayList
    Private clave_tipo_examen_modificar As TIPOSEXAMEN_MEDICINA
    Private columna_examen_modificar As Short
    Private DT_Ingles As DataTable
    Private contador_guardado As Short
    Private bandera_es_servicio_social As Boolean
    Private lPonderaciones_Grupos_Anteriores As ArrayList
    Private listatTipoPago As ArrayList
    Private listaYaPagaron As ArrayList
    Private DS_CalificacionesAlumnos As DataSet
    ''' <summary>
    ''' Date fields start at the type's minimum value until assigned.
    ''' </summary>
    Private fecha_aplicacion_inicial As Date
    Private fecha_entrega_inicial As Date
    Private actaInicial As String
    Private Entro_correcion As Boolean
    Private esta_escrito_sd As Boolean
    Private habilito_modificar As Boolean

#End Region

End Class
