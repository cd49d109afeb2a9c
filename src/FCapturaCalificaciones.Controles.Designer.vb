Partial Class FCapturaCalificaciones
    Inherits System.Windows.Forms.Form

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
    Friend WithEvents b_ver_parciales As System.Windows.Forms.Button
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
    Friend WithEvents b_CambiarPonderacion As System.Windows.Forms.Button
    Friend WithEvents bRecalcular As System.Windows.Forms.Button
    Friend WithEvents TbPonderacion As System.Windows.Forms.TextBox

    Public Enum AREAS As Integer
        OTRA = -1
        DUI = 4
        SS = 5
    End Enum

    Public Enum CASOS_PRUEBAS As Integer
        NORMAL = 0
        SIN_KARDEX = 1
    End Enum

    Public Enum INSERCION As Integer
        BIEN = 1
        MAL = 2
        EXTRAMAL = 3
    End Enum

    Public Enum RET_VAL As Integer
        INCORRECTO = 0
        CORRECTO = 1
        CONDICION = 2
        CORRECTO_LETRA = 3
    End Enum

    Public Enum TABLAS As Integer
        INSCRIP = 0
        PARCIAL_PUB = 1
        CALIF_NO_PUB = 2
        KARDEX = 3
        AREA = 4
        NO_CLASES = 5
        INSCRIP_REV = 6
        FALTAS = 7
        UNEXAMEN = 14
        PAGOCOMPLETO = 15
        ALUMNOSPAGO = 16
    End Enum

End Class
