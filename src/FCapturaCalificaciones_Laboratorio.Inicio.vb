' Builds and drives a grade-capture window whose grid is filled from the database and shaped by
' facultad, exam type and ordinary status. The constructors store the course, group and exam
' context in fields, set which buttons and group boxes show, and open a SqlConnection from the
' settings string. Load then fetches data into ds_datos, builds the grid, reloads saved but
' unpublished grades, and either recalculates averages or shows recalculate buttons. It then locks
' cells per exam type and per student, and ValidaCerrar may send Load back to rebuild the grid.
' Key presses go to a shared handler through ProcessCmdKey, and students in listaYaPagaron are
' highlighted at the end.
Imports System.Data.SqlClient

Partial Public Class FCapturaCalificaciones_Laboratorio
    Inherits System.Windows.Forms.Form

#Region "**********************************MEDICINA*****************************************"

    Private Sub FCapturaCalificaciones_Laboratorio_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim bandera_aplica_kardex As Boolean

        Dim msj As String = ""

        Dim lista_examenes_ordinarios As New ArrayList

        ' The error box is cleared and the helper objects are created fresh on each load, and
        ' setCiclo runs before anything queries OBJ_COMUNES_CALIF, so later calls work against the
        ' current school cycle.
        tb_errores.Text = ""
        tb_errores.Refresh()
        ds_datos = New DataSet
        OBJ_COMUNES_CALIF = New ComunesCalif.Comunes
        OBJ_COMUNES_CALIF.setCiclo(clave_ciclo_escolar)
        OBJ_VALIDA_CALIFICACIONES = New Valida_Datos_Calificaciones.Validar

        DefineTamañoVentana(Me)
        ' Cargar_Datos fills ds_datos and returns True when data was found. On False the form
        ' reports that nothing was found and closes without building the grid.
        If Cargar_Datos(ds_datos, clave_ciclo_escolar, periodo, clave_grupo, clave_materia, area_materia, _
                       no_clases_p1, mostrar_dialogo, no_clases_impartidas, departamento, _
                       nivel_servicio_social, ordinario, DT_Ingles, DT_Inscripciones, bandera_es_servicio_social) = True Then

            ' acta and actaInicial both start as the act number typed in tb_no_acta, so the two
            ' hold the same value until capture changes acta.
            acta = tb_no_acta.Text
            actaInicial = tb_no_acta.Text

            fecha = dtp_fecha_entrega.Value

            Dim lactaInicial As String = ""
            Dim lacta As String = ""
            Dim lclave_unica As String = ""
            Dim lmatricula As String = ""
            Dim lnombre As String = ""
            Dim lbachillerato As String = ""
            Dim lperiodo As String = ""
            Dim larea_p5 As String = ""

            Dim parciales_faltantes As Boolean = False
            Dim BanderaSoloVer As Boolean = True
' Target of the GoTo used when ValidaCerrar answers Reconstruir, so the grid is built again with
' the same local values.
Reconstruir:
            With Me.dgv_datos
                ' A True result means the grid is ready for capture. lactaInicial,
                ' parciales_faltantes and BanderaSoloVer are read right after this call and steer
                ' the rest of the load.
                If Cargar_DatagridView(Me.dgv_datos, col_modificando, ren_modificando, iniciar_validacion, _
                                      salirr, invalidar, _
                                      columna_activa_habilitada, area_materia, modifico, _
                                      ds_datos, no_clases_impartidas, no_clases_p1, mostrar_dialogo, _
                                      lactaInicial, lacta, parcialesxmateria, ordinario, _
                                      facultad, parciales_faltantes, clave_grado, Me.chb_no_acta, Me.tb_no_acta, _
                                      DT_Inscripciones, rpe_profesor, faltanParciales, BanderaSoloVer, plan, carrera) = True Then


                    Me.actaInicial = lactaInicial
                    Carga_Guardado_Sin_Publicar(dgv_datos, ds_datos, OBJ_COMUNES_CALIF, obj_tipo_examen, ordinario, facultad, clave_ciclo_escolar, periodo, clave_materia, clave_grupo, rpe_profesor, plan, carrera, dtp_fecha_aplicacion, dtp_fecha_entrega)
                    ' The active column is set to 3 here, which replaces the value the constructor
                    ' computed with Regresa_ColumnaxTipoExamen, before capture starts.
                    columna_activa_habilitada = 3
                    Call Codigo_Iniciar_Captura2(columna_activa_habilitada, iniciar_validacion, dgv_datos, col_modificando, ren_modificando, no_clases_impartidas, lactaInicial, lacta, plan, carrera)
                    obj_estado_programa = ComunesCalif.Comunes.ESTADO_PROGRAMA.CAPTURA
                    ' For facultad "011" the ponderation button stays enabled only when
                    ' col_modificando is 15. For any other facultad it stays enabled only when
                    ' col_modificando is 9. For example, facultad "011" with column 9 disables it.
                    If (facultad = "011" Or col_modificando = 9) And (col_modificando = 15 Or facultad <> "011") Then
                    Else
                        Me.b_CambiarPonderacion.Enabled = False
                    End If

                    ' If the school cycles can't be read, msj is non-empty and the form closes
                    ' right away. The Return skips all later steps, including the paid-student
                    ' highlighting.
                    DT_fechas_ciclo_escolar =
                        OBJ_COMUNES_CALIF.Regresa_CiclosEscolares_BD(msj, My.Settings.conexion)
                    If msj <> "" Then
                        MessageBox.Show(msj & " el programa será cerrado. ", "ERROR",
                                        MessageBoxButtons.OK, MessageBoxIcon.Error)

                        Me.salirr = ComunesCalif.Comunes.SALIDA.CerrarForma
                        Me.Close()
                        Return
                    End If

                    ' The dates shown at load are kept so later code can compare them with what
                    ' the user picks.
                    fecha_aplicacion_inicial = dtp_fecha_aplicacion.Value
                    fecha_entrega_inicial = dtp_fecha_entrega.Value
                    'Si crea Listas Iniciales
                    Dim bandera_crea_lista_status As Boolean = False
                    Dim pasapoliticacero As Boolean = False
                    ' Averages are recalculated when no partials are missing, or when partials are
                    ' missing but this is an ordinary exam under the Parciales1Examen scheme.
                    ' Otherwise the Else branch below only adjusts buttons for viewing.
                    If (Not parciales_faltantes) OrElse (Me.obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.EXAMEN_ORDINARIO AndAlso Me.ordinario AndAlso Me.obj_caso_ponderacion = ObjSistemaPonderacion.Parciales1Examen) Then
                        If parciales_faltantes Then
                            ' The starting grade list is built only when partials are missing.
                            ' Otherwise it stays empty when Hubo_Cambios_Calificaciones2 receives
                            ' it.
                            lista_examenes_ordinarios = Compartida.Crea_Lista_Inicial2(lista_examenes_ordinarios, dgv_datos, col_modificando, ordinario, facultad, False, False, False, plan, carrera)
                        End If

                        ' For facultad "020" ordinary exams there are three paths. Exception
                        ' materias take the ordinary average and jump to FinCalculo. Materias 472
                        ' and 478–482 take the SD calculation with pasapoliticacero set. Any other
                        ' materia jumps to Normal. When ValidaCarreras_DERECHO_2019 is false, the
                        ' SD calculation runs with pasapoliticacero False.
                        If facultad = "020" AndAlso ordinario Then
                            If OBJ_COMUNES_CALIF.ValidaCarreras_DERECHO_2019(plan, carrera) Then
                                If OBJ_COMUNES_CALIF.ValidaMateriasExcepciones_DERECHO_2019(DT_materias1examen, clave_materia) Then
                                    msj = Calcular_Promedio_Ordinario(ds_datos.Tables(1), ds_datos.Tables(0), Me.parcialesxmateria, Me.ordinario, Me.facultad, Me.obj_tipo_examen, lclave_materia_kardex_ponderacion, Me.plan, carrera)
                                    GoTo FinCalculo
                                Else
                                    ' CDbl raises an InvalidCastException if clave_materia is not
                                    ' numeric, so this check needs a numeric materia key.
                                    If (CDbl(clave_materia) = 478 OrElse (CDbl(clave_materia) = 479) OrElse (CDbl(clave_materia) = 480) OrElse (CDbl(clave_materia) = 481) OrElse (CDbl(clave_materia) = 482)) OrElse CDbl(clave_materia) = 472 Then
                                        pasapoliticacero = True
                                    Else
                                        bandera_crea_lista_status = True
                                        GoTo Normal
                                    End If
                                End If
                            End If

                            ' Validation is switched off while Calcular_SD_Derecho_WIN rewrites
                            ' grade values and switched back on afterwards.
                            iniciar_validacion = False

                            msj = Calcular_SD_Derecho_WIN(ds_datos.Tables(1), ds_datos.Tables(0), Me.parcialesxmateria,
                                                          Me.DS_Ponderaciones, bandera_aplica_kardex, False, Me.OBJ_COMUNES_CALIF, pasapoliticacero)
                            iniciar_validacion = True
                            ' When the kardex does not apply, any message from the calculation is
                            ' dropped, so the run ends in the no-error branch and checks for
                            ' changed grades.
                            If bandera_aplica_kardex = False Then

                                msj = ""
                            End If
                        Else
' Reached normally by the other facultades and by GoTo from the "020" branch. The ordinary average
' is computed from the same two tables.
Normal:
                            msj = Calcular_Promedio_Ordinario(ds_datos.Tables(1), ds_datos.Tables(0), Me.parcialesxmateria, Me.ordinario, Me.facultad, Me.obj_tipo_examen, lclave_materia_kardex_ponderacion, Me.plan, carrera)
                        End If
FinCalculo:
                        If msj <> "" Then
                            ' This exact text is matched character for character, CR/LF pairs
                            ' included. It is replaced with a completion notice instead of being
                            ' shown as an error.
                            If msj = "Existen Alumnos que NO tienen TODOS los PARCIALES." & vbCr & vbLf & vbCr & vbLf & "¿ Desea, aún así, calcular el PROMEDIO ?" Then

                                MessageBox.Show("Se Termino el Proceso de Calculo de Calificaciones",
                                       "ERROR",
                                       MessageBoxButtons.OK,
                                       MessageBoxIcon.Information)
                            Else
                                MessageBox.Show(msj,
                                        "ERROR",
                                        MessageBoxButtons.OK,
                                        MessageBoxIcon.Information)
                            End If
                        Else
                            ' Only runs when the calculation gave no message. If recalculated
                            ' grades differ from the grid, the user is told in green to save them.
                            If Hubo_Cambios_Calificaciones2(dgv_datos, lista_examenes_ordinarios, ordinario, columna_activa_habilitada, facultad, plan, carrera) Then
                                tb_errores.Text = _
                                 "ALGUNAS CALIFICACIONES CAMBIARON, FAVOR DE GUARDAR PARA REGISTRAR LOS CAMBIOS. "
                                tb_errores.ForeColor = Color.Green
                                tb_errores.Refresh()
                            End If
                        End If
                    Else

                        'Estan consultando
                        If facultad = "020" Then
                            If Not OBJ_COMUNES_CALIF.ValidaCarreras_DERECHO_2019(plan, carrera) Then
                                If parciales_faltantes AndAlso ordinario Then
                                    Me.bRecalcular.Visible = True
                                    bRecalcular.Refresh()
                                End If
                            End If
                        Else
                            If obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.EXTRAORDINARIO2 Then
                                Me.b_calcular.Visible = True
                                Me.b_calcular.Text = "Volver a Calcular Promedio"
                                Me.b_calcular.Refresh()
                            ElseIf facultad = "009" AndAlso obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.EXAMEN_ORDINARIO AndAlso ordinario Then
                                Me.b_calcular.Visible = True
                                Me.b_calcular.Text = "Volver a Ponderar"
                                Me.b_calcular.Refresh()
                            End If
                        End If
                    End If

                    ' Cells are locked after any recalculation so the lock reflects the final
                    ' values. pasapoliticacero carries the materia case chosen above.
                    Call BloquearCeldasxTipoExamenxFacultad(facultad, obj_tipo_examen, ordinario, obj_caso_ponderacion, dgv_datos, b_CambiarPonderacion, plan, carrera, pasapoliticacero)

                    If facultad = "020" AndAlso ordinario Then
                        ' In "020" ordinary exams, empty cells in the edited column are also
                        ' locked for each student who lacks the full set of partials.
                        Call BloqueaCeldasSinTodosParciales(ds_datos.Tables(1), ds_datos.Tables(0), parcialesxmateria, dgv_datos, col_modificando)
                    End If

                    ' When Valida_Revalidaciones_Faltantes returns False the form closes.
                    ' Otherwise it is made visible by raising its opacity.
                    If Not Compartida.Valida_Revalidaciones_Faltantes(clave_ciclo_escolar, periodo, clave_materia, clave_grupo, plan, carrera, sqlconexion) Then
                        Me.salirr = ComunesCalif.Comunes.SALIDA.CerrarForma
                        Me.Close()
                    Else
                        Me.Opacity = 100
                    End If

                Else

                    ' When the grid could not be built for a "020" ordinary type-1 exam with
                    ' partials missing, the partial columns are hidden, ponderation controls are
                    ' removed and cells are locked. The form stays open with a warning and
                    ' ordinary capture is blocked.
                    If facultad = "020" AndAlso ordinario AndAlso obj_tipo_examen = 1 AndAlso faltanParciales Then
                        dgv_datos = Oculta_Columnas_Parciales(parcialesxmateria, ordinario, obj_tipo_examen, dgv_datos, False)
                        Me.GroupBox1.Visible = False
                        Me.b_CambiarPonderacion.Visible = False


                        Bloquear_CeldasxError(dgv_datos, obj_tipo_examen, columna_activa_habilitada, facultad)

                        Me.Opacity = 100
                        MessageBox.Show("Faltan alumnos con los: " & parcialesxmateria.ToString() & " parciales, " & vbCr & vbLf & vbCr & vbLf &
                                     " No será posible capturar el examen ordinario ", "AVISO",
                                     MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Else
                        ' In every other failure ValidaCerrar decides the exit. CerrarForma closes
                        ' the form, Reconstruir jumps back to rebuild the grid, and any other
                        ' value leaves the form open as it is.
                        Me.salirr = ValidaCerrar(grupoUsuario, ordinario, obj_tipo_examen, dgv_datos, parciales_faltantes, BanderaSoloVer, salirr)

                        If salirr = ComunesCalif.Comunes.SALIDA.CerrarForma Then
                            Me.Close()
                        ElseIf salirr = ComunesCalif.Comunes.SALIDA.Reconstruir Then
                            GoTo Reconstruir
                        End If
                    End If
                End If
            End With

        Else
            MessageBox.Show("No se encontraron datos", "ERROR",
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Error)

            Me.Close()
        End If
        ' Runs after every path except the early Return. Grid rows for students in listaYaPagaron
        ' are highlighted.
        If Not listaYaPagaron Is Nothing Then
            mensajeYaPagaron(dgv_datos)
        End If
    End Sub



#Region "**********************MEDICINA************************"
    ''' <summary>
    ''' Walks every student key in DT_Claves_Unicas and counts that student's rows in DT_Parciales
    ''' whose clave_tipo_examen is 8. Row i of the key table is taken to be row i of the grid. For
    ''' example, with parcialesxmateria 3 and two such rows, the student's cell in the given column
    ''' is locked if it is empty.
    ''' </summary>
    Public Sub BloqueaCeldasSinTodosParciales(ByVal DT_Parciales As DataTable,
                                              ByVal DT_Claves_Unicas As DataTable,
                                              ByVal parcialesxmateria As Short,
                                              ByVal dgv_datos As DataGridView,
                                              ByVal columna As Short)

        Dim contadorParcialesConCalificacion As Short = 0
        Dim i As Short, j As Short
        'Agarro la clave_unica del vector
        For i = 0 To DT_Claves_Unicas.Rows.Count - 1
            'Recorriendo en tabla de datos parciales
            For j = 0 To DT_Parciales.Rows.Count - 1
                If DT_Parciales.Rows(j)("clave_unica") = DT_Claves_Unicas.Rows(i).Item(0) Then
                    'Si la clave tipo_examen es 8 
                    If DT_Parciales.Rows(j)("clave_tipo_examen") = 8 Then
                        contadorParcialesConCalificacion = contadorParcialesConCalificacion + 1
                    End If

                End If
            Next

            ' A student is counted complete only with exactly parcialesxmateria rows of exam type 8.
            ' Any other count, including more, locks the cell.
            If contadorParcialesConCalificacion <> parcialesxmateria Then

                ' The lock is skipped when the grid has no data source or no rows. Only an empty
                ' cell is locked, so grades already entered stay editable.
                If Not dgv_datos.DataSource Is Nothing AndAlso dgv_datos.Rows.Count > 0 Then 'Esto lo puse para el cambio de materias de 193 a 194
                    If dgv_datos.Rows(i).Cells(columna).Value.ToString.Trim = "" Then
                        dgv_datos.Rows(i).Cells(columna).ReadOnly = True
                    End If
                End If

            End If

            ' The counter is reset for each student so counts don't carry over to the next key.
            contadorParcialesConCalificacion = 0

        Next 'claves 


    End Sub

#End Region


#End Region


#Region "CONSTRUCTOR"
    ''' <summary>
    ''' Parameterless constructor that fills the form with fixed sample values for course, group,
    ''' facultad and labels. It opens a connection from the default settings string.
    ''' </summary>
    Public Sub New()
        'SOLO PRUEBAS POSTERIORMENTE SE DE BEN ENVIAR COMO PARAMETRO
        Me.InitializeComponent()

        Me.clave_ciclo_escolar = "2011-2012"
        Me.periodo = "S1"
        Me.clave_materia = "1230"
        Me.clave_grupo = "002"
        rpe_profesor = "0"

        Me.nivel_materia = 2 'No_se_avisaron_nivel 1,2,3,4,5
        captura_calificacion = "CONOCIDO" 'Nombre Captura/Sin_Kardex
        obj_tipo_examen = ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.PARCIAL_1
        Me.lab_materia.Text = "NADA"
        Me.lab_materia.Refresh()
        Me.lab_profesor.Text = "NOC"
        Me.lab_profesor.Refresh()

        Me.lab_horario.Text = "3-4"
        Me.lab_horario.Refresh()
        parcialesxmateria = 4
        facultad = "015"
        ' Exam indices are shifted by the number of partials beyond three. For example, 4 partials
        ' give a shift of 1, and 3 or fewer give 0.
        If parcialesxmateria > 3 Then
            sumar_indice_examenes = parcialesxmateria - 3
        Else
            sumar_indice_examenes = 0
        End If


        ' The initial active column is derived from partial count, exam type and ordinary status,
        ' with columns not hidden.
        columna_activa_habilitada = Regresa_ColumnaxTipoExamen(parcialesxmateria, obj_tipo_examen, ordinario, False)

        no_clases_p1 = 0
        col_modificando = 0
        ren_modificando = 0
        no_clases_impartidas = 0
        modifico = False
        mostrar_dialogo = True
        ' Validation stays off and save/cancel stay disabled until Load has built the grid and
        ' capture starts.
        iniciar_validacion = False
        Me.dgv_datos.MultiSelect = False
        Me.b_cancelar.Enabled = False
        Me.b_cancelar.Refresh()
        Me.b_guardar.Enabled = False
        Me.b_guardar.Refresh()

        sqlconexion = New SqlClient.SqlConnection(My.Settings.conexion.ToString)

    End Sub

    ''' <summary>
    ''' Extraordinary captures enable the absence controls and label the save button with the exam
    ''' type and its ordinal suffix. Ordinary captures hide the class-count box, and also hide
    ''' calculation and partial viewing for materias named as social service.
    ''' </summary>
    Private Sub Habilita_Controles_Parciales(ByVal ordinario As Boolean, ByVal nombreMateria As String)
        If ordinario = False Then 'Si es extraordinario

            Me.chb_no_faltas.Enabled = True
            Me.chb_no_faltas.Refresh()

            Me.gb_no_clases.Enabled = True
            Me.gb_calcular.Visible = False

            Me.b_guardar.Text =
            "Guardar " & obj_tipo_examen.ToString & Regresa_Lugar_Examen(obj_tipo_examen) & " Parcial"

        Else

            Me.gb_no_clases.Visible = False
            Me.gb_no_clases.Refresh()

            If nombreMateria.ToUpper().Contains("SERVICIO SOCIAL") Then

                Me.gb_calcular.Visible = False

                Me.b_ver_parciales.Visible = False
            End If
        End If

    End Sub


    ''' <summary>
    ''' Returns the ordinal suffix appended to the exam number in the save button. 1 and 3 give
    ''' "er.", 2 "do.", 4–6 "to.", 7 "mo.", 8 "vo.", and any other value gives an empty string.
    ''' </summary>
    Private Function Regresa_Lugar_Examen(ByVal obj_tipo_examen As Short) As String
        Dim lugar As String = ""
        Select Case obj_tipo_examen
            Case 1, 3
                lugar = "er."

            Case 2
                lugar = "do."
            Case 4, 5, 6
                lugar = "to."

            Case 7
                lugar = "mo."
            Case 8
                lugar = "vo."

        End Select


        Return lugar
    End Function

    ''' <summary>
    ''' Main constructor. It copies the course, group, professor and exam context into fields and
    ''' derives the column offsets. It sets the connection string and opens the SqlConnection, then
    ''' decides which calculation and viewing controls to show for the exam type, facultad and
    ''' ponderation case.
    ''' </summary>
    Public Sub New(ByVal cadena_conexion As String, ByVal ciclo_escolar As String, ByVal priodo As String, _
                   ByVal cve_materia As String, ByVal grupo As String, ByVal rpeprofesor As String,
                   ByVal nombre_captura As String, ByVal tipo_examen_capturar As ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA,
                   ByVal nombre_materia As String, ByVal nombre_profesor As String, ByVal horario As String, _
                   ByVal nivel_materia1 As Short, ByVal parcialesxmateria1 As Short, ByVal ordinario1 As Boolean, _
                   ByVal carrera1 As String, ByVal plan1 As Short, ByVal facultad1 As String, ByVal grado As Char,
                   ByVal lclave_materia_kardex_ponderacion As ArrayList,
                   ByVal grupoUsuario As String, _
                   ByVal resultado_consulta2 As Short,
                   Optional ByVal obj_caso_ponderacion1 As Short = 0,
                   Optional ByVal DS_Ponderaciones As DataSet = Nothing)

        'SOLO PRUEBAS POSTERIORMENTE SE DE BEN ENVIAR COMO PARAMETRO
        Me.InitializeComponent()

        Me.lclave_materia_kardex_ponderacion = lclave_materia_kardex_ponderacion

        Me.clave_ciclo_escolar = ciclo_escolar
        Me.periodo = priodo
        Me.clave_materia = cve_materia
        Me.clave_grupo = grupo
        rpe_profesor = rpeprofesor
        captura_calificacion = nombre_captura
        'Nuevo Proceso
        Me.obj_tipo_examen = tipo_examen_capturar
        Me.resultado_consulta2 = resultado_consulta2

        If ordinario = True Then
            ' For an ordinary capture, any exam type above 1 is replaced with EXAMEN_ORDINARIO,
            ' and type 1 or lower is kept.
            obj_tipo_examen = IIf(obj_tipo_examen > 1, ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA.EXAMEN_ORDINARIO, obj_tipo_examen)
        End If

        Me.nivel_materia = nivel_materia1 'No_se_avisaron_nivel 1,2,3,4,5

        parcialesxmateria = parcialesxmateria1
        Me.ordinario = ordinario1
        Me.carrera = carrera1
        Me.plan = plan1
        Me.facultad = facultad1
        Me.clave_grado = grado
        suma_extra_medicina = 0 'Para Bloquear Columnas Nadas Mas en Medicina
        ' Facultades "020" and "009" get one extra administrative column offset. Only "009" also
        ' gets the extra offset of 4 used to lock its columns.
        If facultad = "020" OrElse facultad = "009" Then
            sumar_reg_administrativo = 1
            If facultad = "009" Then
                suma_extra_medicina = 4 'Para Bloquear Columnas Nadas Mas en Medicina
            End If
        Else
            sumar_reg_administrativo = 0
        End If

        columna_activa_habilitada = Regresa_ColumnaxTipoExamen(parcialesxmateria, obj_tipo_examen, ordinario, Me.ocultar_columnas)

        no_clases_p1 = 0
        no_clases_impartidas = 0
        col_modificando = 0
        ren_modificando = 0
        modifico = False
        mostrar_dialogo = True
        iniciar_validacion = False
        Me.dgv_datos.MultiSelect = False
        Me.b_cancelar.Enabled = False
        Me.b_cancelar.Refresh()
        Me.b_guardar.Enabled = False
        Me.b_guardar.Refresh()
        Me.obj_caso_ponderacion = obj_caso_ponderacion1

        ' The connection string is changed before sqlconexion is built from My.Settings.conexion
        ' just below.
        My.Settings.ChangeConnectionString = cadena_conexion

        sqlconexion = New SqlClient.SqlConnection(My.Settings.conexion.ToString)

        Call Habilita_Controles_Parciales(ordinario, nombre_materia)

        ' For ordinary type-1 exams the calculation group appears under the Parciales3Examen3
        ' scheme, except for social-service materias. For "020" this also requires
        ' ValidaCarreras_DERECHO_2019. Facultad "009" instead gets a "Ponderar Calificaciones"
        ' button. Types 2–4 only disable the class-count box, and type 9 shows the partials
        ' viewer.
        If ordinario = True Then
            If obj_tipo_examen = 1 Then

                Me.gb_no_clases.Enabled = False
                If (obj_caso_ponderacion = ObjSistemaPonderacion.Parciales3Examen3) AndAlso facultad <> "020" AndAlso facultad <> "009" Then

                    If nombre_materia.ToUpper().Contains("SERVICIO SOCIAL") Then
                        Me.gb_calcular.Visible = False

                        Me.b_ver_parciales.Visible = False
                    Else
                        Me.gb_calcular.Visible = True
                        Me.gb_calcular.Refresh()
                        Me.b_calcular.Visible = True
                        Me.b_calcular.Refresh()
                    End If
                ElseIf (obj_caso_ponderacion = ObjSistemaPonderacion.Parciales3Examen3) AndAlso facultad = "020" AndAlso OBJ_COMUNES_CALIF.ValidaCarreras_DERECHO_2019(plan, carrera) Then
                    If nombre_materia.ToUpper().Contains("SERVICIO SOCIAL") Then
                        Me.gb_calcular.Visible = False

                        Me.b_ver_parciales.Visible = False
                    Else
                        Me.gb_calcular.Visible = True
                        Me.gb_calcular.Refresh()
                        Me.b_calcular.Visible = True
                        Me.b_calcular.Refresh()
                    End If
                ElseIf facultad = "009" Then
                    Me.b_calcular.Visible = True
                    Me.b_calcular.Text = "Ponderar Calificaciones"
                    Me.b_calcular.Refresh()
                End If

            ElseIf obj_tipo_examen = 2 Then

                Me.gb_no_clases.Enabled = False

            ElseIf obj_tipo_examen = 3 Then

                Me.gb_no_clases.Enabled = False

            ElseIf obj_tipo_examen = 4 Then

                Me.gb_no_clases.Enabled = False

            ElseIf obj_tipo_examen = 9 Then

                Me.b_ver_parciales.Visible = True
                Me.b_ver_parciales.Refresh()
            End If

        End If


        Me.lab_materia.Text = nombre_materia
        Me.lab_materia.Refresh()

        Me.lab_profesor.Text = nombre_profesor
        Me.lab_profesor.Refresh()

        Me.lab_horario.Text = horario
        Me.lab_horario.Refresh()

        Me.DS_Ponderaciones = DS_Ponderaciones
        ' The user group is stored lowercased, so later comparisons against it must use lowercase
        ' text.
        Me.grupoUsuario = grupoUsuario.ToLower
        ' A professor name of exactly "SIN_KARDEX" selects the SIN_KARDEX test case. Any other
        ' name selects NORMAL.
        If nombre_profesor = "SIN_KARDEX" Then
            objCasosPruebas = CASOS_PRUEBAS.SIN_KARDEX
        Else
            objCasosPruebas = CASOS_PRUEBAS.NORMAL
        End If

    End Sub

    ''' <summary>
    ''' Every command key goes to Codigo_Iniciar-style shared handling in Codigo_ProcessCmdKey with
    ''' the full capture state. When it answers RET_VAL.CONDICION, the form's controls are disabled
    ''' through Deshabilita_Controles(0).
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, _
                                               ByVal keyData As System.Windows.Forms.Keys) _
                                               As Boolean

        If Codigo_ProcessCmdKey(Me.dgv_datos, col_modificando, ren_modificando, obj_areas, _
                           area_materia, iniciar_validacion, msg, keyData, obj_tipo_examen, _
                           clave_ciclo_escolar, periodo, clave_materia, clave_grupo, rpe_profesor, _
                           captura_calificacion, lab_guardando, modifico, obj_tipo_validacion, _
                           departamento, _
                           nivel_servicio_social, nivel_materia, DT_Ingles, OBJ_COMUNES_CALIF, facultad, _
                           esta_escrito_sd, ordinario, bandera_es_servicio_social, invalidar) = RET_VAL.CONDICION Then
            'Bloqueando Controles Si es que Elimino el Profesor la Ponderacion
            Deshabilita_Controles(0)
        End If

    End Function

    ''' <summary>
    ''' Reads the pagos_captura_parciales flag from the first row of table 15 of the dataset.
    ''' Returns False when the dataset is Nothing or that table has no rows.
    ''' </summary>
    Private Function VerificaestaActivoPagosCapturaParciales(ByVal DS_Datos As DataSet) As Boolean
        Dim pagos_captura As Boolean = False
        If Not DS_Datos Is Nothing AndAlso DS_Datos.Tables(15).Rows.Count <> 0 Then
            If DS_Datos.Tables(15).Rows(0)("pagos_captura_parciales") = True Then
                pagos_captura = True
            End If
        End If

        Return pagos_captura
    End Function

    ''' <summary>
    ''' Same check as for partials, but reads the pagos_captura_finales flag from the first row of
    ''' table 15.
    ''' </summary>
    Private Function VerificaestaActivoPagosCapturaFinales(ByVal DS_Datos As DataSet) As Boolean
        Dim pagos_captura As Boolean = False
        If Not DS_Datos Is Nothing AndAlso DS_Datos.Tables(15).Rows.Count <> 0 Then
            If DS_Datos.Tables(15).Rows(0)("pagos_captura_finales") = True Then
                pagos_captura = True
            End If
        End If

        Return pagos_captura
    End Function

    ''' <summary>
    ''' Compares cell 1 of each grid row with every entry of listaYaPagaron and paints each match
    ''' light green. The first match writes its listatTipoPago text into tb_errores. Later matches
    ''' append a fixed "Ya Realizo su Pago." line, because contador counts matches across the whole
    ''' grid.
    ''' </summary>
    Private Sub mensajeYaPagaron(ByRef dgv_datos As DataGridView)
        Dim contador As Short = 0
        If dgv_datos.Rows.Count > 0 Then
            For i As Integer = 0 To dgv_datos.Rows.Count - 1
                For j As Short = 0 To listaYaPagaron.Count - 1
                    ' Cell 1 is converted with CInt and the list entry with CDbl, so both must
                    ' hold numeric text or the conversion raises an exception.
                    If CInt(dgv_datos.Rows(i).Cells(1).Value) = CDbl(listaYaPagaron(j).ToString) Then
                        If contador = 0 Then
                            tb_errores.Text = "Se Actualizo Alguna Calificación del Alumnno " & listaYaPagaron(j).ToString & ", " & listatTipoPago(j).ToString
                        Else
                            tb_errores.Text = tb_errores.Text & vbCrLf & "Se Actualizo Alguna Calificación del Alumnno " & listaYaPagaron(j).ToString & ", Ya Realizo su Pago."
                        End If
                        dgv_datos.Rows(i).DefaultCellStyle.BackColor = Color.LightGreen

                        contador = contador + 1
                    End If
                Next


            Next
        End If
    End Sub

#End Region

End Class
