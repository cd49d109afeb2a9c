<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FCapturaCalificaciones_Laboratorio
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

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
    Friend WithEvents gb_no_clases As System.Windows.Forms.GroupBox
    Friend WithEvents lab_no_clases As System.Windows.Forms.Label
    Friend WithEvents chb_no_faltas As System.Windows.Forms.CheckBox
    Friend WithEvents tb_no_clases As System.Windows.Forms.TextBox
    Friend WithEvents b_calcular As System.Windows.Forms.Button
    Friend WithEvents tb_errores As System.Windows.Forms.TextBox
    Friend WithEvents lab_errores As System.Windows.Forms.Label
    Friend WithEvents lab_titulo As System.Windows.Forms.Label
    Friend WithEvents pb_logotipo As System.Windows.Forms.PictureBox
    Friend WithEvents lab_fecha_aplicacion As System.Windows.Forms.Label
    Friend WithEvents dtp_fecha_entrega As System.Windows.Forms.DateTimePicker
    Friend WithEvents lab_fecha_entrega As System.Windows.Forms.Label
    Friend WithEvents dtp_fecha_aplicacion As System.Windows.Forms.DateTimePicker
    Friend WithEvents lab_no_acta As System.Windows.Forms.Label
    Friend WithEvents chb_no_acta As System.Windows.Forms.CheckBox
    Friend WithEvents tb_no_acta As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents gb_calcular As System.Windows.Forms.GroupBox
    Friend WithEvents TbPonderacion As TextBox
    Friend WithEvents b_CambiarPonderacion As Button
    Friend WithEvents bRecalcular As System.Windows.Forms.Button
    Friend WithEvents b_ver_parciales As Button

    Private sqlconexion As System.Data.SqlClient.SqlConnection
    Private obj_areas As FCapturaCalificaciones_Laboratorio.AREAS
    Private obj_tipo_validacion As ComunesCalif.Comunes.TIPO_VALIDACION
    Private salirr As ComunesCalif.Comunes.SALIDA
    Private OBJ_COMUNES_CALIF As ComunesCalif.Comunes
    Private OBJ_VALIDA_CALIFICACIONES As Valida_Datos_Calificaciones.Validar
    Private DT_plan_estudios As DataTable
    Private DT_Inscripciones As DataTable
    Private DT_Faltas As DataTable
    Private ds_datos As DataSet
    Private DT_materias1examen As DataTable
    Private DT_fechas_ciclo_escolar As DataTable
    Private DT_Ingles As DataTable
    Private DS_Ponderaciones As DataSet
    Private obj_tipo_examen As Short
    Private resultado_consulta2 As Short
    Private col_modificando As Short
    Private ren_modificando As Short
    Private no_clases_impartidas As Short
    Private no_clases_p1 As Short
    Private departamento As Short
    Private nivel_servicio_social As Short
    Private nivel_materia As Short
    Private parcialesxmateria As Short
    Private sumar_indice_examenes As Short
    Private plan As Short
    Private sumar_reg_administrativo As Short
    Private columna_activa_habilitada As Short
    Private suma_extra_medicina As Short
    Private obj_caso_ponderacion As Short
    Private numMorosos As Short
    Private BanderaInicioChecar As Boolean
    Private carrera As String
    Private facultad As String
    Private fecha As Date
    Private acta As String
    Private actaInicial As String
    Private clave_ciclo_escolar As String
    Private periodo As String
    Private clave_materia As String
    Private clave_grupo As String
    Private rpe_profesor As String
    Private captura_calificacion As String
    Private iniciar_validacion As Boolean
    Private mostrar_dialogo As Boolean
    Private ordinario As Boolean
    Private invalidar As Boolean
    Private modifico As Boolean
    Private ocultar_columnas As Boolean
    Private clave_grado As Char
    Private area_materia As Integer
    Private lponderacion As ArrayList
    Private listaYaPagaron As ArrayList
    Private listatTipoPago As ArrayList
    Private listaAlumnosNoPago As ArrayList
    Private lclave_materia_kardex_ponderacion As ArrayList
    Private lista_calificaciones_inicial As ArrayList
    Private fecha_aplicacion_inicial As Date
    Private fecha_entrega_inicial As Date
    Private obj_estado_programa As ComunesCalif.Comunes.ESTADO_PROGRAMA
    Private bandera_es_servicio_social As Boolean
    Private faltanParciales As Boolean
    Private grupoUsuario As String
    Private acepta_literales As Boolean
    Private objCasosPruebas As FCapturaCalificaciones_Laboratorio.CASOS_PRUEBAS
    Private esta_escrito_sd As Boolean
    Private habilito_modificar As Boolean
    Private lista_correcciones As ArrayList
End Class
