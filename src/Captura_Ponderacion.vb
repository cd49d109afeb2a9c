''' <summary>
''' Captures (or, when modificar, changes) the group's weighting of each partial and saves it.
''' The automatic weighting gives every partial the same part (1/n).
''' </summary>
Public Class Captura_Ponderacion

    Private clave_ciclo_escolar, periodo, clave_materia, clave_grupo, rpe_profesor As String
    Private parcialesxmateria As Short
    Private modificar As Boolean

    Public Sub New(ByVal cadena_conexion As String, ByVal ciclo_escolar As String, ByVal priodo As String, ByVal cve_materia As String, ByVal grupo As String, ByVal rpeprofesor As String, ByVal nombre_captura As String, ByVal tipo_examen_capturar As Short, ByVal nombre_materia As String, ByVal nombre_profesor As String, ByVal horario As String, ByVal nivel_materia As Short, ByVal parcialesxmateria1 As Short, ByVal ordinario As Boolean, ByVal carrera As String, ByVal plan As Short, ByVal facultad As String, ByVal grado As Char, ByVal modificar1 As Boolean)
        InitializeComponent()
        My.Settings.ChangeConnectionString = cadena_conexion
        clave_ciclo_escolar = ciclo_escolar
        periodo = priodo
        clave_materia = cve_materia
        clave_grupo = grupo
        rpe_profesor = rpeprofesor
        parcialesxmateria = parcialesxmateria1
        modificar = modificar1
        lab_materia.Text = nombre_materia
        lab_profesor.Text = nombre_profesor
        lab_horario.Text = horario
    End Sub

    ''' <summary>
    ''' Finds partial i's weighting box by its name, so i = 3 gives tb_pond3; it returns Nothing
    ''' when the form has no control of that name.
    ''' </summary>
    Private Function Caja(ByVal i As Short) As TextBox
        Return CType(Me.Controls("tb_pond" & i), TextBox)
    End Function

    ''' <summary>
    ''' Shows a checked box and a text box for each partial from 1 to parcialesxmateria, so that
    ''' count must not exceed the tb_pondN and chb_pondN controls on the form. In modificar mode it
    ''' also fills the boxes with the saved weightings.
    ''' </summary>
    Private Sub Captura_Ponderacion_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim DS_Ponderaciones As DataSet = Nothing
        Dim mensaje As String = ""
        If modificar Then
            DS_Ponderaciones = New ComunesCalif.Comunes().Consulta_PonderacionesxParcial_BD(clave_ciclo_escolar, periodo, clave_grupo, clave_materia, rpe_profesor, mensaje, clave_materia, My.Settings.conexion)
        End If
        For i As Short = 1 To parcialesxmateria
            Dim automatica As Boolean = False
            CType(Me.Controls("chb_pond" & i), CheckBox).Visible = True
            CType(Me.Controls("chb_pond" & i), CheckBox).Checked = True
            Caja(i).Visible = True
            ' RegresaValorPonderacionxParcial also sets automatica through its ByRef argument,
            ' which the next line reads.
            If DS_Ponderaciones IsNot Nothing Then Caja(i).Text = Compartida.RegresaValorPonderacionxParcial(DS_Ponderaciones, i, automatica).Trim()
            ' Checking the box here runs chb_automatica_CheckStateChanged at once, but only the
            ' first time its state changes.
            If automatica Then chb_automatica.CheckState = CheckState.Checked
        Next
    End Sub

    ''' <summary>
    ''' Checked, every partial's box turns read-only and shows an equal share, so with 4 partials
    ''' each shows "1/4". Unchecked, the boxes become editable again and keep their text.
    ''' </summary>
    Private Sub chb_automatica_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chb_automatica.CheckStateChanged
        For i As Short = 1 To parcialesxmateria
            Caja(i).ReadOnly = (chb_automatica.CheckState = CheckState.Checked)
            If Caja(i).ReadOnly Then Caja(i).Text = "1/" & parcialesxmateria
        Next
    End Sub

    Private Sub b_guardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_guardar.Click
        ' An empty result means the weightings passed the validation. Any other result is the
        ' message shown below.
        Dim mensaje As String = Compartida.Valida_100_Porciento(chb_automatica, chb_pond1, chb_pond2, chb_pond3, chb_pond4, chb_pond5, chb_pond6, tb_pond1, tb_pond2, tb_pond3, tb_pond4, tb_pond5, tb_pond6)
        If mensaje = "" Then
            ' es_fraccion = 1 makes RegresaValor read each box as a fraction.
            Dim es_fraccion As Short = Compartida.EsFraccion(parcialesxmateria, tb_pond1, tb_pond2, tb_pond3, tb_pond4, tb_pond5, tb_pond6)
            For i As Short = 1 To parcialesxmateria
                ' Saves one partial at a time and stops at the first failed insert. Partials saved
                ' before it stay saved, and mensaje then holds the reason.
                If Not Compartida.Inserta_PonderacionesxParcial_BD(clave_ciclo_escolar, periodo, clave_grupo, clave_materia, rpe_profesor, i, Compartida.RegresaValor(Caja(i), es_fraccion = 1), es_fraccion, mensaje, ComunesCalif.Comunes.CASOS_PONDERACION.Ponderacion_Medicina, My.Settings.conexion) Then Exit For
            Next
        End If
        ' On any message the form stays open so the weightings can be corrected and saved again.
        If mensaje <> "" Then
            MessageBox.Show(mensaje, "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Me.Close()
    End Sub

    Private Sub b_cancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_cancelar.Click
        Me.Close()
    End Sub

End Class
