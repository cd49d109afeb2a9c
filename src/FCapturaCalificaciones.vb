' Drives a Windows Forms grade-capture window. On load it checks the subject's partial-exam count,
' fills a DataSet and the grid through Cargar_Datos and Cargar_DatagridView, and starts capture.
' It then picks, by faculty code, ordinary flag and exam type, whether to recompute averages, show
' a recalculate button or lock cells. The form-level fields carry the selection (cycle, period,
' subject, group, plan, career, faculty) and the working tables between these steps, so they must
' hold values before Load runs. The shared salirr value links Load with FormClosing and decides
' whether a close goes through silently, is cancelled once, or asks for confirmation.
Imports System.Data.SqlClient
Imports ComunesCalif
Imports CapturaCalificaciones.Captura_Calificaciones_MEDICINA
Imports CapturaCalificaciones.Generales

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FCapturaCalificaciones
    Inherits System.Windows.Forms.Form

#Region "Declaración_de_Variables"


    ''' <summary>
    ''' Load passes its ConnectionString to ObtenerNumeroParciales at the very start and passes the
    ''' whole connection to Valida_Revalidaciones_Faltantes, so it must be assigned before the form
    ''' loads.
    ''' </summary>
    Dim sqlconexion As SqlConnection

    Private obj_areas As AREAS
    Private obj_tipo_validacion As Comunes.TIPO_VALIDACION
    Private OBJ_VALIDA_CALIFICACIONES As Valida_Datos_Calificaciones.Validar

    Dim DT_plan_estudios As DataTable 'catalogo de materias
    Dim DT_Inscripciones As DataTable
    Dim DT_Faltas As DataTable
    Dim ds_datos As DataSet
    Dim DT_materias1examen As DataTable
    Dim DT_fechas_ciclo_escolar As DataTable
    Dim DT_Ingles As DataTable
    Dim DS_Ponderaciones As DataSet

    Dim obj_tipo_examen As Int16
    ''' <summary>
    ''' Filled by Cargar_DatagridView. Load then reads col_modificando to set the ponderación button
    ''' state, as the column for the baseline lists, and as the column that gets cell locking.
    ''' </summary>
    Dim col_modificando, ren_modificando As Int16
    Dim no_clases_impartidas As Int16
    Dim no_clases_p1 As Int16
    Dim departamento As Int16
    Dim nivel_servicio_social As Int16
    Dim nivel_materia As Int16
    ''' <summary>
    ''' Set in Load from ObtenerNumeroParciales. It is the exact count of type-8 rows each student
    ''' needs to keep the ordinary cell editable in BloqueaCeldasSinTodosParciales.
    ''' </summary>
    Dim parcialesxmateria As Int16
    Dim sumar_indice_examenes As Int16
    Dim plan As Int16
    Dim sumar_reg_administrativo As Int16
    Dim columna_activa_habilitada As Int16

    Dim suma_extra_medicina As Int16
    Dim obj_caso_ponderacion As Int16
    Dim numMorosos As Int16

    Dim carrera As String
    Dim facultad As String
    Dim fecha As Date
    Dim acta, actaInicial, clave_ciclo_escolar, periodo, clave_materia, clave_grupo, rpe_profesor, captura_calificacion As String
    Dim iniciar_validacion, mostrar_dialogo, ordinario, invalidar, modifico, ocultar_columnas As Boolean
    Dim clave_grado As Char
    Dim area_materia As Integer

    Dim lponderacion As ArrayList
    Dim listaYaPagaron As ArrayList
    Dim listatTipoPago As ArrayList
    Dim listaAlumnosNoPago As ArrayList
    Dim lclave_materia_kardex_ponderacion As ArrayList

    ''' <summary>
    ''' Baseline copy of the grid's grades, built in Load by Crea_Lista_Inicial2 only in the
    ''' ponderación cases tested there.
    ''' </summary>
    Dim lista_calificaciones_inicial As ArrayList

    ''' <summary>
    ''' Date picker values, recorded once capture has started and the cycle dates loaded without
    ''' error.
    ''' </summary>
    Dim fecha_aplicacion_inicial, fecha_entrega_inicial As Date

    Private grupoUsuario As String
    Dim objCasosPruebas As CASOS_PRUEBAS

    Private lista_correcciones As ArrayList

#End Region

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' salirr works as a close gate. Si lets the close go through. No cancels this one attempt and
    ''' moves to No_preguntarCerrar, so the next attempt asks. No_preguntarCerrar shows a Yes/No
    ''' dialog and cancels on No. Any other value closes without asking.
    ''' </summary>
    Private Sub FCapturaCalificaciones_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If salirr = Comunes.SALIDA.Si Then

        Else
            If salirr = Comunes.SALIDA.No Then
                salirr = Comunes.SALIDA.No_preguntarCerrar
                e.Cancel = True
            Else
                If salirr = Comunes.SALIDA.No_preguntarCerrar Then
                    If MessageBox.Show("¿Está seguro que desea SALIR?", "PREGUNTA", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then
                        e.Cancel = True
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs setup in a fixed order: partial-count check, data load, grid load, capture start,
    ''' averaging or button setup, cell locking, baseline copy and revalidation check. The
    ''' partial-count and cycle-date failures set salirr to Si before closing, so FormClosing does
    ''' not prompt.
    ''' </summary>
    Private Sub FCapturaCalificaciones_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim base_datos_completa As Boolean
        Dim msg As String = ""
        ' Stays empty unless the valida_sd_s branch fills it. After averaging,
        ' Hubo_Cambios_Calificaciones2 compares the grid with it.
        Dim LISTA_AUXILIAR As New ArrayList

        tb_errores.Text = ""
        tb_errores.Refresh()

        ds_datos = New DataSet

        OBJ_COMUNES_CALIF = New Comunes
        ' The cycle goes onto the shared helper first. The same object then serves the
        ' partial-count, cycle-date and career checks below.
        OBJ_COMUNES_CALIF.setCiclo(clave_ciclo_escolar)
        OBJ_VALIDA_CALIFICACIONES = New Valida_Datos_Calificaciones.Validar

        'Obtener el numero de parciales que requiere la materia
        '------------------------------------------------------------------
        ManejarVisibilidadBotonPonderacion(clave_ciclo_escolar, periodo, clave_materia, clave_grupo, rpe_profesor)
        'se agrega validación
        'se agrega facultad
        Dim no_Parciales_materia As Integer
        no_Parciales_materia = OBJ_COMUNES_CALIF.ObtenerNumeroParciales(clave_materia, plan, carrera, sqlconexion.ConnectionString)
        ' Faculty 011 skips the check. Other faculties close when the requested exam number is
        ' above the subject's partials. For example, a subject with 2 partials and obj_tipo_examen
        ' 3 gives 2 < 3, so the message shows and the form closes.
        If facultad = "011" Then
            ' no hace validacion
        Else
            If no_Parciales_materia < obj_tipo_examen Then
                MessageBox.Show("Esta materia solo tiene " & no_Parciales_materia.ToString & " parciales.", "Error de Captura", MessageBoxButtons.OK, MessageBoxIcon.Error)

                salirr = Comunes.SALIDA.No_preguntarCerrar

                ' Ending on Si lets Me.Close finish without FormClosing's confirmation dialog.
                salirr = Comunes.SALIDA.Si
                Me.Close()
                Return
            End If
        End If

        ' Stored for faculty 011 too, even though no comparison with obj_tipo_examen was made
        ' there.
        parcialesxmateria = no_Parciales_materia
        '---------------------------------------------------------------------
        'FIN

        DefineTamañoVentana(Me)

        'Obtener los datos ya guardados de la selección * Sección "A" especial .
        '--------------------------------------------------------------------
        If Cargar_Datos(ds_datos, clave_ciclo_escolar, periodo, clave_grupo, clave_materia, area_materia, no_clases_p1, mostrar_dialogo, no_clases_impartidas, departamento, nivel_servicio_social, ordinario, DT_Ingles, DT_Inscripciones, bandera_es_servicio_social) = True Then
            ' Both hold the acta text as it stands right after Cargar_Datos. actaInicial is
            ' replaced with acta_exam once the grid loads.
            acta = tb_no_acta.Text
            actaInicial = tb_no_acta.Text

            'inicializa variables
            fecha = dtp_fecha_entrega.Value

            Dim acta_exam As String = ""
            Dim acta_exam_juicio As String = ""
            Dim acta_exam_coordinador As String = ""
            Dim acta_exam_jefe_d As String = ""
            Dim acta_exam_finado_materia As String = ""
            Dim acta_exam_ct_baja As String = ""
            Dim acta_exam_ocho_p As String = ""
            Dim acta_exam_grupo_artistas As String = ""
            Dim valida_sd_s As Boolean = False
            Dim MODIFICO_SD_S As Boolean = True
            ' The body normally runs once and leaves through Exit Do. Only the jump to
            ' reiniciar_ciclo, taken when ValidaCerrar returns Ciclo_Reinicio, repeats the grid
            ' load.
            Do

                'Cargar datos del Dataset a DataGridView
                '-----------------------------------------------------------------------------
                If Cargar_DatagridView(dgv_datos, col_modificando, ren_modificando, iniciar_validacion, salirr, invalidar, columna_activa_habilitada, area_materia, modifico, ds_datos, no_clases_impartidas, no_clases_p1, mostrar_dialogo, acta_exam, acta_exam_juicio, parcialesxmateria, ordinario, facultad, valida_sd_s, clave_grado, chb_no_acta, tb_no_acta, DT_Inscripciones, rpe_profesor, faltanParciales, MODIFICO_SD_S, plan, carrera) = True Then

                    actaInicial = acta_exam

                    'Codificar: proceso de 
                    'captura_de_calificaciones:
                    Codigo_Iniciar_Captura2(columna_activa_habilitada, iniciar_validacion, dgv_datos, col_modificando, ren_modificando, no_clases_impartidas, acta_exam, acta_exam_juicio, plan, carrera)
                    ' Capture has started: Salir with unsaved changes asks to save first.
                    obj_estado_programa = Comunes.ESTADO_PROGRAMA.CAPTURA

                    ' b_CambiarPonderacion stays enabled only when the active column is 9 for
                    ' faculties other than 011, or 15 for 011. For example, faculty 009 with
                    ' column 10 makes the first test true and disables it.
                    If (facultad <> "011" AndAlso col_modificando <> 9) OrElse (col_modificando <> 15 AndAlso facultad = "011") Then
                        b_CambiarPonderacion.Enabled = False
                    End If
                    dgv_datos = Oculta_Columnas_Parciales(parcialesxmateria, ordinario, obj_tipo_examen, dgv_datos, False)


                    'obtiene los intercalares activos, registrados en la BD
                    '------------------------------------------------------------------------

                    DT_fechas_ciclo_escolar = OBJ_COMUNES_CALIF.Regresa_CiclosEscolares_BD(msg, My.Settings.conexion)

                    ' A non-empty msg from the cycle-date lookup ends the session. salirr becomes
                    ' Si, so the close skips the question.
                    If msg <> "" Then
                        MessageBox.Show(msg & " el programa será cerrado. ", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        salirr = Comunes.SALIDA.Si
                        Me.Close()
                        Return
                    End If
                    ' Recorded only after capture has started and the cycle dates loaded without
                    ' error.
                    fecha_aplicacion_inicial = dtp_fecha_aplicacion.Value
                    fecha_entrega_inicial = dtp_fecha_entrega.Value

                    Dim salir_de_derecho As Boolean = False
                    Dim materias_de_parciales_opcionales As Boolean = False

                    'VALIDA SI ES PRIMERA VEZ QUE ENTRA DEL SERVICIO SOCIAL
                    '-----------------------------------------------------------------------
                    If valida_sd_s = False Or (obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.Primer_Examen_Parcial AndAlso ordinario = True AndAlso obj_caso_ponderacion = Comunes.CASOS_MEDICINA.TOMANDO_PARCIALES) Then
                        ' Taken before any averaging call, so Hubo_Cambios_Calificaciones2 can
                        ' detect grades those calls changed.
                        If valida_sd_s = True Then
                            LISTA_AUXILIAR = Compartida.Crea_Lista_Inicial2(LISTA_AUXILIAR, dgv_datos, col_modificando, ordinario, facultad, False, False, False, plan, carrera)

                        End If

                        If facultad = "020" Then
                            If ordinario = True Then
                                ' For faculty 020 in ordinary, careers accepted here use
                                ' Calcular_Promedio_Ordinario for subjects in the exceptions
                                ' table. Other subjects split again: 478–482 and 472 go through
                                ' Calcular_SD_Derecho_WIN with optional partials, and the rest use
                                ' Calcular_Promedio_Ordinario. Careers not accepted always use
                                ' Calcular_SD_Derecho_WIN.
                                If OBJ_COMUNES_CALIF.ValidaCarreras_DERECHO_2019(plan, carrera) Then
                                    'el de derecho no tiene parciales
                                    If OBJ_COMUNES_CALIF.ValidaMateriasExcepciones_DERECHO_2019(DT_materias1examen, clave_materia) Then
                                        'el de derecho no tiene parciales
                                        msg = Calcular_Promedio_Ordinario(ds_datos.Tables(1), ds_datos.Tables(0), parcialesxmateria, ordinario, facultad, obj_tipo_examen, lclave_materia_kardex_ponderacion, plan, carrera)
                                    Else
                                        If CDbl(clave_materia) = 478 OrElse CDbl(clave_materia) = 479 OrElse CDbl(clave_materia) = 480 OrElse CDbl(clave_materia) = 481 OrElse CDbl(clave_materia) = 482 OrElse CDbl(clave_materia) = 472 Then
                                            'si tiene los examenes parciales de derecho
                                            salir_de_derecho = False
                                            ' Passed to both Calcular_SD_Derecho_WIN and
                                            ' BloquearCeldasxTipoExamenxFacultad, so the later
                                            ' locking knows these subjects take optional partials.
                                            materias_de_parciales_opcionales = True
                                        Else
                                            salir_de_derecho = True
                                            'no tiene parciales
                                            'terminar
                                        End If

                                        If salir_de_derecho = False Then
                                            'DERECHO
                                            'obtiene el promedios para mostrarlo antes de intercambio
                                            'y que muestre si pasa o no
                                            '--------------------
                                            iniciar_validacion = False
                                            msg = Calcular_SD_Derecho_WIN(ds_datos.Tables(1), ds_datos.Tables(0), parcialesxmateria, DS_Ponderaciones, base_datos_completa, False, OBJ_COMUNES_CALIF, materias_de_parciales_opcionales)
                                            iniciar_validacion = True
                                            ' When base_datos_completa comes back False the
                                            ' message is dropped, so no dialog appears.
                                            If base_datos_completa = False Then
                                                'NO IMPRIME
                                                msg = ""
                                            End If
                                        Else
                                            msg = Calcular_Promedio_Ordinario(ds_datos.Tables(1), ds_datos.Tables(0), parcialesxmateria, ordinario, facultad, obj_tipo_examen, lclave_materia_kardex_ponderacion, plan, carrera)
                                        End If
                                    End If
                                Else
                                    'DERECHO
                                    iniciar_validacion = False
                                    msg = Calcular_SD_Derecho_WIN(ds_datos.Tables(1), ds_datos.Tables(0), parcialesxmateria, DS_Ponderaciones, base_datos_completa, False, OBJ_COMUNES_CALIF, materias_de_parciales_opcionales)
                                    iniciar_validacion = True
                                    ' Same rule as the optional-partials branch: an incomplete
                                    ' result clears msg.
                                    If base_datos_completa = False Then
                                        'NO IMPRIME
                                        msg = ""
                                    End If
                                End If
                            Else
                                msg = Calcular_Promedio_Ordinario(ds_datos.Tables(1), ds_datos.Tables(0), parcialesxmateria, ordinario, facultad, obj_tipo_examen, lclave_materia_kardex_ponderacion, plan, carrera)
                            End If

                        Else
                            msg = Calcular_Promedio_Ordinario(ds_datos.Tables(1), ds_datos.Tables(0), parcialesxmateria, ordinario, facultad, obj_tipo_examen, lclave_materia_kardex_ponderacion, plan, carrera)
                        End If

                        If msg <> "" Then
                            ' This exact text means the calculation finished, so a fixed
                            ' completion notice replaces it. Any other text is shown as it is.
                            If msg = "Existen Alumnos que NO tienen TODOS los PARCIALES." & ControlChars.CrLf & ControlChars.CrLf & "¿ Desea, aún así, calcular el PROMEDIO ?" Then
                                'quiere recalcular
                                MessageBox.Show("Se Termino el Proceso de Calculo de Calificaciones", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Information)

                            Else
                                MessageBox.Show(msg, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            End If
                        Else
                            ' With no message, any difference between the grid and LISTA_AUXILIAR
                            ' turns the status box green with a reminder to save.
                            If Hubo_Cambios_Calificaciones2(dgv_datos, LISTA_AUXILIAR, ordinario, columna_activa_habilitada, facultad, plan, carrera) = True Then
                                tb_errores.Text = "ALGUNAS CALIFICACIONES CAMBIARON, FAVOR DE GUARDAR PARA REGISTRAR LOS CAMBIOS. "
                                tb_errores.ForeColor = Color.Green
                                tb_errores.Refresh()
                            End If

                        End If

                    Else
                        'Cuando es DERECHO
                        If facultad = "020" Then
                            'derecho no usa DataGridView
                            If OBJ_COMUNES_CALIF.ValidaCarreras_DERECHO_2019(plan, carrera) = True Then
                                'no hace calculo de promedio en datagridview
                            Else
                                ' For 020 careers outside ValidaCarreras_DERECHO_2019, bRecalcular
                                ' appears only when valida_sd_s and ordinario are both True.
                                If valida_sd_s = True AndAlso ordinario = True Then
                                    bRecalcular.Visible = True
                                    bRecalcular.Refresh()
                                End If
                            End If
                        Else


                            'Menos DERECHO

                            'MEDICINA
                            If obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.Servicio_Social Then
                                ' The Servicio_Social exam type offers a manual recalculation.
                                ' Faculty 009 gets a re-weight button only for exam type 1 in
                                ' ordinary.
                                b_calcular.Visible = True
                                b_calcular.Text = "Volver a Calcular Promedio"
                                b_calcular.Refresh()
                            Else
                                'NO ES MEDICINA
                                'SON:
                                'EXAMEN PRIMER PARCIAL 009

                                If facultad = "009" Then
                                    '1 es examen primer parcial
                                    If obj_tipo_examen = 1 AndAlso ordinario = True Then
                                        b_calcular.Visible = True
                                        b_calcular.Text = "Volver a Ponderar"
                                        b_calcular.Refresh()
                                    End If
                                End If

                            End If

                        End If

                    End If

                    ' Runs on every successful grid load, after the averaging branch, for all
                    ' faculties.
                    BloquearCeldasxTipoExamenxFacultad(facultad, obj_tipo_examen, ordinario, obj_caso_ponderacion, dgv_datos, b_CambiarPonderacion, plan, carrera, materias_de_parciales_opcionales)


                    If facultad = "020" Then
                        If ordinario = True Then
                            ' Faculty 020 in ordinary also locks blank cells in col_modificando
                            ' for students whose type-8 row count differs from parcialesxmateria.
                            BloqueaCeldasSinTodosParciales(ds_datos.Tables(1), ds_datos.Tables(0), parcialesxmateria, dgv_datos, col_modificando)
                        End If

                    End If


                    ' para cada tipo de examen
                    ' crear lista inicial
                    If obj_caso_ponderacion = Comunes.CASOS_MEDICINA.TM_No_cero Or (valida_sd_s = True AndAlso obj_caso_ponderacion <> Comunes.CASOS_MEDICINA.TOMANDO_PARCIALES) Then
                        lista_calificaciones_inicial = Compartida.Crea_Lista_Inicial2(lista_calificaciones_inicial, dgv_datos, col_modificando, ordinario, facultad, False, False, False, plan, carrera)
                    End If

                    ' A False result closes the form with salirr Si and no prompt. Otherwise the
                    ' form is set fully opaque.
                    If Compartida.Valida_Revalidaciones_Faltantes(clave_ciclo_escolar, periodo, clave_materia, clave_grupo, plan, carrera, sqlconexion) = False Then
                        salirr = Comunes.SALIDA.Si
                        Me.Close()
                    Else
                        Me.Opacity = 100
                    End If

                Else

                    'no hay datos que cargar al datagrid

                    If facultad = "020" AndAlso ordinario = True AndAlso obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.Primer_Examen_Parcial AndAlso faltanParciales = True Then
                        'para DERECHO
                        'ocultar todas las columnas de parciales
                        dgv_datos = Oculta_Columnas_Parciales(parcialesxmateria, ordinario, obj_tipo_examen, dgv_datos, False)
                        'lanzar los datos a menos
                        'bloquear todo
                        GroupBox1.Visible = False
                        b_CambiarPonderacion.Visible = False
                        Bloquear_CeldasxError(dgv_datos, obj_tipo_examen, columna_activa_habilitada, facultad)

                        Me.Opacity = 100

                        MessageBox.Show("Faltan alumnos con los: " & parcialesxmateria.ToString & " parciales, " & vbNewLine & vbNewLine & " No será posible capturar el examen ordinario ", "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Warning)

                    Else
                        ' ValidaCerrar sets the next state. Si closes, Ciclo_Reinicio reloads the
                        ' grid, and any other value leaves the form as it is.
                        salirr = ValidaCerrar(grupoUsuario, ordinario, obj_tipo_examen, dgv_datos, valida_sd_s, MODIFICO_SD_S, salirr)

                        If salirr = Comunes.SALIDA.Si Then
                            Me.Close()
                        Else
                            If salirr = Comunes.SALIDA.Ciclo_Reinicio Then
                                GoTo reiniciar_ciclo
                            End If
                        End If
                    End If
                End If

                'en el caso que no se puedan cargar los datos se cerrara la pagina
                Exit Do

' Jumping here reaches Loop, so the Do body runs again from the grid load.
reiniciar_ciclo:
            Loop
        Else
            ' This close leaves salirr unchanged, so FormClosing acts on whatever state it already
            ' holds.
            MessageBox.Show("No se encontraron datos", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Close()
        End If

        ' Reached on every path above, including those that called Me.Close, whenever
        ' listaYaPagaron has been assigned.
        If listaYaPagaron IsNot Nothing Then
            mensajeYaPagaron(dgv_datos)
        End If

    End Sub

    ''' <summary>
    ''' For each student in DT_Claves_Unicas, keyed by its first column, counts the rows in
    ''' DT_Parciales with the same clave_unica and clave_tipo_examen 8. If the count differs from
    ''' parcialesxmateria and the student's cell in columna is blank, that cell is locked. Grid row
    ''' i is taken as the student in row i of DT_Claves_Unicas, so both must share order and the
    ''' grid needs at least that many rows.
    ''' </summary>
    Public Sub BloqueaCeldasSinTodosParciales(ByVal DT_Parciales As DataTable, ByVal DT_Claves_Unicas As DataTable, ByVal parcialesxmateria As Int16, ByVal dgv_datos As DataGridView, ByVal columna As Int16)

        'Recorre cada fila que existe, para buscar a cada alumno en la tabla de parcioales
        Dim contador_parciales As Int16

        For id_roww As Int16 = 0 To DT_Claves_Unicas.Rows.Count - 1 '0, 1 
            ' The full partials table is scanned for each student, so the work grows with students
            ' times partial rows.
            For x_roww As Int16 = 0 To DT_Parciales.Rows.Count - 1
                If DT_Parciales.Rows(x_roww).Item("clave_unica") = DT_Claves_Unicas.Rows(id_roww).Item(0) Then
                    If DT_Parciales.Rows(x_roww).Item("clave_tipo_examen") = 8 Then
                        contador_parciales += 1
                        '0-> 1 
                    End If

                End If
            Next
            ' A student keeps the cell editable only with exactly parcialesxmateria type-8 rows.
            ' For example, with 3 partials 2 or 4 such rows lock the cell if it is empty.
            If contador_parciales <> parcialesxmateria Then
                ' Nothing is locked when the grid has no data source or no rows. Cells that
                ' already hold a grade stay editable.
                If dgv_datos.DataSource IsNot Nothing And dgv_datos.Rows.Count > 0 Then
                    If dgv_datos.Rows(id_roww).Cells(columna).Value.ToString.Trim = "" Then
                        dgv_datos.Rows(id_roww).Cells(columna).ReadOnly = True
                    End If
                End If
            End If
            ' Reset for each student; without it, counts would carry over and lock students who
            ' have all their partials.
            contador_parciales = 0
        Next


    End Sub


End Class
