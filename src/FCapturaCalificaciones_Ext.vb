<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FCapturaCalificaciones_Ext
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' disposing is False when called from the finalizer, and managed components are then
            ' left alone. components stays Nothing if the designer added no components.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Runs in Finally so the base form still releases its handle and controls even if
            ' disposing the components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets handlers bind through Handles clauses. Assigning another control to one of
    ''' these fields moves those handlers to the new control.
    ''' </summary>
    Friend WithEvents dgv_datos As System.Windows.Forms.DataGridView
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents b_guardar As System.Windows.Forms.Button
    Friend WithEvents b_salir As System.Windows.Forms.Button
    Friend WithEvents lab_guardando As System.Windows.Forms.Label
    Friend WithEvents b_cancelar As System.Windows.Forms.Button
    Friend WithEvents lab_materia As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lab_profesor As System.Windows.Forms.Label
    Friend WithEvents lab_horario As System.Windows.Forms.Label
    Friend WithEvents tb_no_acta As System.Windows.Forms.TextBox
    Friend WithEvents lab_fecha_aplicacion As System.Windows.Forms.Label
    Friend WithEvents dtp_fecha_aplicacion As System.Windows.Forms.DateTimePicker
    Friend WithEvents lab_num_acta As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents tb_errores As System.Windows.Forms.TextBox
    Friend WithEvents b_calcular As System.Windows.Forms.Button
    Friend WithEvents pb_logotipo As System.Windows.Forms.PictureBox
    Friend WithEvents chb_no_acta As System.Windows.Forms.CheckBox
    Friend WithEvents lab_fecha_entrega As System.Windows.Forms.Label
    Friend WithEvents dtp_fecha_entrega As System.Windows.Forms.DateTimePicker
    Friend WithEvents b_corregir As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox

    ''' <summary>
    ''' Every name in one Dim list takes the trailing type, so all five are String. Dim at class
    ''' level makes them Private.
    ''' </summary>
    Dim clave_ciclo_escolar, periodo, clave_materia, clave_grupo, rpe_profesor As String
    Dim captura_calificacion As String
    Dim obj_tipocalificacion As TIPOCALIFACION
    Dim sqlconexion As SqlClient.SqlConnection
    Dim area_materia As Integer

    Dim obj_areas As AREAS
    ''' <summary>
    ''' Both are Short, so assigning a column or row index above 32767 throws an OverflowException.
    ''' </summary>
    Dim col_modificando, ren_modificando As Short
    Dim iniciar_validacion As Boolean 'Valida cuando es nuevo renglon
    Dim obj_tipo_examen As Short ' Valida que tipo de examen es
    Private salirr As ComunesCalif.Comunes.SALIDA
    Dim invalidar As Boolean
    Dim modifico As Boolean 'para validar si modifico..no permitirle salir a Kardex
    Private obj_tipo_validacion As ComunesCalif.Comunes.TIPO_VALIDACION
    Dim mostrar_dialogo As Boolean
    Dim DT_Inscripciones As DataTable
    Dim departamento As Short
    Dim nivel_servicio_social As Short
    Dim nivel_materia As Short
    Dim carrera As String
    Dim plan As Short
    Dim ds_datos As DataSet
    Dim lponderacion As ArrayList

    ''' <summary>
    ''' Both fields are Short, as with the shared type in the list above.
    ''' </summary>
    Dim columna_activa_habilitada, suma_extra_medicina As Short

    Dim facultad As String
    Dim parcialesxmateria As Short 'Es el numero de parciales que tiene la calificacion

    Private OBJ_COMUNES_CALIF As ComunesCalif.Comunes
    Private OBJ_VALIDA_CALIFICACIONES As Valida_Datos_Calificaciones.Validar
    Dim lista_calificaciones_inicial As ArrayList

    Dim fecha As Date 'fecha que devuelve la captura de la fecha del nuevo examen
    Dim acta As String 'cave acta

    Dim DT_fechas_ciclo_escolar As DataTable
    'Calificaciones que se guardaron desde BD las guardamos para guardar modificaciones
    Dim lCalificacionesRespaldo As ArrayList 'Calificaciones actuales que ya estan guardadas en BD
    Dim listaYaPagaron As ArrayList
    Dim listatTipoPago As ArrayList
    'Dt para los alumnos de ingles
    Dim DT_Ingles As DataTable
    Dim obj_estado_programa As ESTADO_PROGRAMA
    Dim contador_guardado As Short ' para saber si ya se guardo para poder cargar la informacion de correcciones.
    Dim lista_correcciones As ArrayList
    Dim actaInicial As String
    Dim fecha_aplicacion_inicial As Date
    Dim fecha_entrega_inicial As Date
    Dim grupoUsuario As String
    Dim lPonderaciones_Grupos_Anteriores As ArrayList
    Dim DS_CalificacionesAlumnos As DataSet
    Dim habilito_modificar As Boolean 'Para saber si se tiene que habilitar las calificaciones del grupo para su modificación.
End Class
