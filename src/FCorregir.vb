''' <summary>
''' Modal dialog that asks the user to confirm or choose which exam a grade correction starts from,
''' and returns that choice as an Int16. The constructor stores the weighting mode, Load sets the
''' prompt text and checkbox visibility for that mode, and Mostrar_Dlg_FCorregir shows the form and
''' returns opcion_examen_corregir once it closes. The checkbox handlers and the Aceptar button
''' write the result, while Cancel and any other way of closing leave it at 0.
''' </summary>
Public Class FCorregir
    Public Enum PONDERACION
        PROM_PARC = 1
        CAPTURAR_PROM
        EXAMEN_ORD
    End Enum
    Private obj_tipo_ponderacion As PONDERACION
    ''' <summary>
    ''' These two flags are typed Object but only hold True or False; FormClosed reads them to tell
    ''' a button exit from closing the window directly.
    ''' </summary>
    Private salio_cancelar As Object = False
    Private salio_aceptar As Object = False

    'DECLARACION DE VARIABLES
    Private opcion_examen_corregir As Int16 = 0

    Public Sub New()

        InitializeComponent()
    End Sub

    Public Sub New(ByVal obj_caso_ponderacion As Int16)
        InitializeComponent()
        ' The Int16 is stored as a PONDERACION without checking it. A value outside 1 to 3, or the
        ' parameterless constructor's default of 0, matches no branch in Load or b_aceptar_Click,
        ' so Aceptar then neither sets a result nor closes the form.
        Me.obj_tipo_ponderacion = obj_caso_ponderacion
    End Sub

    Private Sub FCorregir_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Only CAPTURAR_PROM shows the two checkboxes. The other modes already fix the exam, so
        ' their checkboxes stay hidden and Aceptar picks the value itself.
        If obj_tipo_ponderacion = PONDERACION.PROM_PARC Then
            lab_texto_arriba.Text = "Usted seleccionó el tipo de ponderación: PROMEDIO EXAMENES PARCIALES" & vbCrLf & vbCrLf & " Para realizar una modificación es necesario que haya corregido, alguna calificación de algún parcial, ya que, se volverán a promediar." & vbCrLf & vbCrLf & " ¿ Esta seguro de volver a PROMEDIAR ?"
            lab_texto_arriba.Refresh()
            chb_examen_ordinario.Visible = False
            chb_examen_ordinario.Refresh()
            chb_promedio_parcial.Visible = False
            chb_promedio_parcial.Refresh()
        ElseIf obj_tipo_ponderacion = PONDERACION.CAPTURAR_PROM Then
            lab_texto_arriba.Text = "Favor de seleccionar el examen a corregir.-"
            lab_texto_arriba.Refresh()
            chb_examen_ordinario.Visible = True
            chb_examen_ordinario.Refresh()
            chb_promedio_parcial.Visible = True
            chb_promedio_parcial.Refresh()
        ElseIf obj_tipo_ponderacion = PONDERACION.EXAMEN_ORD Then
            lab_texto_arriba.Text = "Usted seleccionó el tipo de ponderación: CAPTURAR EXAMEN ORDINARIO" & vbCrLf & vbCrLf & " Y a partir de este examen podrá corregir la calificación." & vbCrLf & vbCrLf & " ¿ Esta seguro de querer corregir ?"
            lab_texto_arriba.Refresh()
            chb_examen_ordinario.Visible = False
            chb_examen_ordinario.Refresh()
            chb_promedio_parcial.Visible = False
            chb_promedio_parcial.Refresh()
        End If

    End Sub
    'FUNCION PARA MOSTRAR EL DIALOGO
    Public Function Mostrar_Dlg_FCorregir() As Int16
        ' ShowDialog blocks until the form closes, so the return reads the value left by the
        ' handlers and FormClosed.
        Me.ShowDialog()
        Return opcion_examen_corregir
    End Function

    Private Sub chb_promedio_parcial_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chb_promedio_parcial.CheckedChanged
        If CType(sender, CheckBox).CheckState = CheckState.Checked Then
            CType(sender, CheckBox).ForeColor = Color.Blue
            ' Unchecking the other box raises its CheckedChanged, which sets
            ' opcion_examen_corregir to 0. The assignment below must come after this line, or
            ' switching from one box to the other would return 0.
            chb_examen_ordinario.CheckState = CheckState.Unchecked
            chb_examen_ordinario.ForeColor = Color.Black
            opcion_examen_corregir = TIPOSEXAMEN_MEDICINA.PROM_PARCIAL
        Else
            CType(sender, CheckBox).ForeColor = Color.Black
            opcion_examen_corregir = 0
        End If
    End Sub

    Private Sub chb_examen_ordinario_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chb_examen_ordinario.CheckedChanged
        If CType(sender, CheckBox).CheckState = CheckState.Checked Then
            CType(sender, CheckBox).ForeColor = Color.Blue
            chb_promedio_parcial.CheckState = CheckState.Unchecked
            chb_promedio_parcial.ForeColor = Color.Black
            opcion_examen_corregir = TIPOSEXAMEN_MEDICINA.PARCIAL_ORDINARIO
        Else
            CType(sender, CheckBox).ForeColor = Color.Black
            opcion_examen_corregir = 0
        End If
    End Sub


    Private Sub b_aceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_aceptar.Click
        If obj_tipo_ponderacion = PONDERACION.CAPTURAR_PROM Then       'Si se va a corregir a partir de examenes parcliales
            ' The checkbox handlers have already set the result, so Aceptar only requires that one
            ' box is checked.
            If chb_examen_ordinario.CheckState = CheckState.Unchecked AndAlso chb_promedio_parcial.CheckState = CheckState.Unchecked Then
                MessageBox.Show("Es necesario que seleccione una opcion", "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            salio_aceptar = True
            Me.Close()
        ElseIf obj_tipo_ponderacion = PONDERACION.EXAMEN_ORD Then
            ' The checkboxes are hidden in this mode, so the result is set here instead.
            opcion_examen_corregir = TIPOSEXAMEN_MEDICINA.PARCIAL_ORDINARIO   ' Se esta seleccionando a partir del Examen Ordinario
            salio_aceptar = True
            Me.Close()
        ElseIf obj_tipo_ponderacion = PONDERACION.PROM_PARC Then                    ' Se esta seleccionnado por promedio de parciales
            opcion_examen_corregir = TIPOSEXAMEN_MEDICINA.PROM_PARCIAL
            salio_aceptar = True
            Me.Close()
        End If
    End Sub

    Private Sub b_aceptar_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles b_aceptar.MouseLeave
        ' MouseMove and MouseLeave swap the button's colours for a hover effect: blue on white
        ' normally, white on blue under the pointer.
        b_aceptar.ForeColor = Color.Blue
        b_aceptar.BackColor = Color.White
    End Sub

    Private Sub b_aceptar_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles b_aceptar.MouseMove
        b_aceptar.ForeColor = Color.White
        b_aceptar.BackColor = Color.Blue
    End Sub

    Private Sub b_cancelar_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles b_cancelar.MouseLeave
        b_cancelar.ForeColor = Color.Red
        b_cancelar.BackColor = Color.White
    End Sub

    Private Sub b_cancelar_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles b_cancelar.MouseMove
        b_cancelar.ForeColor = Color.White
        b_cancelar.BackColor = Color.Red
    End Sub


    Private Sub b_cancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_cancelar.Click
        ' Clearing the result here means Cancel returns 0 even if a checkbox was ticked.
        opcion_examen_corregir = 0
        salio_cancelar = True
        Me.Close()

    End Sub

    Private Sub FCorregir_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ' Closing through the title bar or Alt+F4 sets neither flag, so any checkbox choice is
        ' discarded and the dialog returns 0.
        If salio_cancelar = False AndAlso salio_aceptar = False Then
            opcion_examen_corregir = 0
        End If

    End Sub
End Class
