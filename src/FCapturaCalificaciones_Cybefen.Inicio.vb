''' <summary>The start of the screen, as its twin FCapturaCalificaciones_Brasatro has it, and its buttons.</summary>
Partial Public Class FCapturaCalificaciones_Cybefen
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Load runs the whole start of the capture in order. It reads the data, then the grid, then
    ''' the column to capture, dates, buttons, hidden columns and locks. It then builds the baseline
    ''' grades and the faculty 092 adjustments, positions the cursor and loads the school cycles,
    ''' and last flags grades that differ from the baseline. Each failure shows a message and closes
    ''' the form without running the later steps.
    ''' </summary>
    Private Sub FCapturaCalificaciones_CybefenLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Load resets state and replaces the Comunes instance created by the constructor.
        EntraCorregir = False
        ds_datos = New DataSet
        regresa = False

        OBJ_COMUNES_CALIF = New Comunes
        OBJ_VALIDA_CALIFICACIONES = New Valida_Datos_Calificaciones.Validar

        ' error_inspecciona is reused. It first holds the message from the partial-average
        ' recalculation, then is cleared again before the school-cycle query so an old message
        ' cannot look like a new failure.
        Dim error_inspecciona As String = ""
        ' The error box is emptied and repainted at once, so a change notice from an earlier load
        ' never shows before the comparison at the end decides whether one is needed.
        Me.tb_errores.Text = ""
        Me.tb_errores.Refresh()

        ' DefineTamañoVentana only acts on screens shorter than 1024 px. For example, a 768 px
        ' screen gives a height of 715 and a width of 715 × 1.65 = 1179.75, stored as 1180, and
        ' the border becomes sizable.
        DefineTamañoVentana(Me)

        ' A False result here skips everything below and closes with "NO se encontraron datos".
        If Cargar_Datos(ds_datos, clave_ciclo_escolar, periodo, clave_grupo, clave_materia, area_materia, no_clases_p1, mostrar_dialogo, no_clases_impartidas, departamento, nivel_servicio_social, ordinario, obj_tipo_examen, existen_parciales, publicada_promedio_parcial, publicada_parcial_ordinario, publicada, DT_Ingles, OBJ_COMUNES_CALIF) Then

            ' These locals start empty or False and are handed to Cargar_DatagridView. The nivel_*
            ' flags are then read by every later branch: the column choice, the button layout, the
            ' recalculation, the locks and the cursor placement.
            Dim acta As String = ""
            Dim nombre_profesor As String = ""
            Dim regreso As Boolean = False
            Dim nivel_uno As Boolean = False
            Dim nivel_dos As Boolean = False
            Dim nivel_tres As Boolean = False
            Dim nivel_cuatro As Boolean = False
            Dim nivel_cinco As Boolean = False

            ' The exam type is cast to the TIPOSEXAMEN_MEDICINA enum for this call only. A False
            ' result leads to the notice about grades the teacher has not published, not to a data
            ' error.
            If Cargar_DatagridView(Me.dgv_datos, Me.col_modificando, Me.ren_modificando, Me.iniciar_validacion, Me.salirr, Me.invalidar, Me.area_materia, Me.modifico, Me.ds_datos, no_clases_impartidas, no_clases_p1, mostrar_dialogo, acta, nombre_profesor, Me.parcialesxmateria, Me.ordinario, facultad, regreso, nivel_uno, nivel_dos, nivel_tres, nivel_cuatro, nivel_cinco, Me.clave_ciclo_escolar, Me.periodo, Me.clave_materia, Me.clave_grupo, CType(Me.obj_tipo_examen, Comunes.TIPOSEXAMEN_MEDICINA)) Then

                ' actaInicial keeps the acta as it was at load time. Termina_Correccion later
                ' deletes the kardex grades under this acta, even if the acta box was edited in
                ' between.
                actaInicial = acta
                ' -1 is the only value treated as failure. Any other value becomes the captured
                ' column for the start of capture, the cursor placement and the first row
                ' selection.
                Me.columna_activa_habilitada = Regresa_ColumnaxTipoExamen_Inicial(Me.parcialesxmateria, obj_tipo_examen, ordinario, ocultar_columnas, nivel_uno, nivel_dos, nivel_tres, nivel_cinco, obj_caso_ponderacion, b_corregir)
                If columna_activa_habilitada = -1 Then
                    MessageBox.Show("Ocurrió un error para identificar la columna" & Chr(13) & Chr(10) & "La aplicación sera cerrada.", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    salirr = Comunes.SALIDA.SALIR_ERROR
                    Me.Close()
                Else

                    Dim INDICE_TABLA_FECHA As Short = 0
                    Dim INDICE_TABLA_ORDINARIO As Short = 0
                    Dim INDICE_TABLA_PARCIAL_ORDINARIO As Short = 0
                    Dim INDICE_TABLA_PARCIAL As Short = 0
                    Dim EXISTE_MAS_DE_UN_REGISTRO As Boolean = False
                    ' The table indexes start at 0 and are worked out from the exam type and the
                    ' publication flags. Only INDICE_TABLA_PARCIAL is used afterwards, to pick the
                    ' table the dates come from.
                    Regresa_IndiceTablaFechaxTipoExamen(Me.obj_tipo_examen, Me.ds_datos, EXISTE_MAS_DE_UN_REGISTRO, Me.ordinario, Me.publicada_promedio_parcial, INDICE_TABLA_ORDINARIO, INDICE_TABLA_PARCIAL, Me.publicada_parcial_ordinario, INDICE_TABLA_PARCIAL_ORDINARIO, Me.publicada, INDICE_TABLA_FECHA)
                    ' The date pickers and their labels are filled from the chosen table of
                    ' ds_datos together with the acta read by the grid load.
                    Asigna_Fechas(INDICE_TABLA_PARCIAL, Me.ds_datos.Tables(INDICE_TABLA_PARCIAL), Me.clave_materia, CType(Me.obj_tipo_examen, Comunes.TIPOSEXAMEN_MEDICINA), Me.ordinario, Me.publicada, Me.dtp_fecha_aplicacion, Me.dtp_fecha_entrega, Me.lab_fecha_aplicacion, Me.lab_fecha_entrega, 0, acta)
                    Ajustar_Ocultar_Botones(nivel_uno, nivel_dos, nivel_tres, nivel_cuatro, True, Me.obj_tipo_examen)

                    ' Capture starts on the column found above; col_modificando and
                    ' ren_modificando are the position that the key handler and the buttons then
                    ' work from.
                    Codigo_Iniciar_Captura(Me.columna_activa_habilitada, Me.iniciar_validacion, Me.dgv_datos, Me.col_modificando, Me.ren_modificando, Me.no_clases_impartidas)

                    ' Passing False hides no partial entirely. With 3 partials and exam type 2
                    ' outside ordinario, parcial1, parcial2, faltas1 and faltas2 stay visible and
                    ' parcial3 and faltas3 are hidden. In ordinario every partial stays visible,
                    ' every faltas column is hidden, and calificacion and reg_adm are shown.
                    Me.dgv_datos = Oculta_Columnas_Parciales(Me.parcialesxmateria, Me.ordinario, Me.obj_tipo_examen, Me.dgv_datos, False)
                    If Me.dgv_datos.Rows.Count > 0 Then
                        ' Column 0 is renumbered from the current row order, so the first student
                        ' shows 1 and the thirtieth shows 30.
                        For i As Integer = 0 To Me.dgv_datos.Rows.Count - 1
                            Me.dgv_datos.Rows(i).Cells(0).Value = (i + 1)
                        Next
                    End If

                    ' The recalculation runs in two cases: in ordinario when level four is set and
                    ' level two is not, or when levels one, two and three are all set. For
                    ' example, ordinario with only nivel_cuatro qualifies, while ordinario with
                    ' nivel_dos and nivel_cuatro does not.
                    If (Me.ordinario AndAlso Not nivel_dos AndAlso nivel_cuatro) OrElse (nivel_dos AndAlso nivel_uno AndAlso nivel_tres) Then
                        If Me.obj_caso_ponderacion = Comunes.CASOS_PONDERACION.PARCIALES_CAPTURAN_OTRO_PROFESOR Then
                            ' The weights are read from the database for this group, subject and
                            ' teacher and passed as the last argument. A non-empty returned
                            ' message is shown only as information, and loading continues.
                            error_inspecciona = Calcular_Promedio_Parcial_o_Parcial_Ordinario_MEDICINA(Me.ds_datos.Tables(1), ds_datos.Tables(0), Me.parcialesxmateria, Me.ordinario, Me.facultad, Me.obj_tipo_examen, False, False, nivel_tres, Me.col_modificando, True, Me.lPonderaciones_Grupos_Anteriores, Me.DS_CalificacionesAlumnos, Me.dgv_datos, OBJ_COMUNES_CALIF.Consulta_PonderacionesxParcial_BD(Me.clave_ciclo_escolar, Me.periodo, Me.clave_grupo, Me.clave_materia, Me.rpe_profesor, "", Me.clave_materia, My.Settings.conexion))
                            If error_inspecciona <> "" Then
                                MessageBox.Show(error_inspecciona, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            End If
                        End If

                    End If


                    ' Faculty 009 locks its cells here unless the social service flag is set. The
                    ' constructor leaves that flag False.
                    If Me.facultad = "009" AndAlso Not bandera_es_servicio_social Then
                        Me.dgv_datos = Bloquear_Celdas(Me.dgv_datos, Me.obj_tipo_examen, Me.col_modificando, Me.facultad, nivel_uno, nivel_dos, nivel_tres, False, Me.ordinario, Me.obj_caso_ponderacion, Me.regresa)
                    End If

                    '¡No se debe borrar!
                    lista_calificaciones_inicial = Crea_Lista_Inicial2(lista_calificaciones_inicial, Me.dgv_datos, Me.col_modificando, Me.ordinario, Me.facultad, nivel_dos, nivel_tres, False, Me.plan, Me.carrera)

                    ' Faculty 092 adjusts the baseline only when the subject checks as "materia".
                    ' The grid rows are matched to the baseline by the trimmed key in column 1,
                    ' and rows whose key is DBNull are skipped.
                    If Me.facultad = "092" Then
                        If VerificarMateriaYLaboratorio(clave_materia, carrera, Me.plan).Resultado = "materia" Then
                            If lista_calificaciones_inicial IsNot Nothing Then
                                For i As Integer = 0 To lista_calificaciones_inicial.Count - 1
                                    Dim alumno As CALXALUMNO = lista_calificaciones_inicial(i)
                                    Dim CLAVE As String = alumno.clave_unica
                                    For Fila As Short = 0 To Me.dgv_datos.RowCount - 1
                                        If Me.dgv_datos.Rows(Fila).Cells(1).Value IsNot DBNull.Value Then
                                            If Me.dgv_datos.Rows(Fila).Cells(1).Value.ToString.Trim = CLAVE Then
                                                'asignar calificacion
                                                Dim nivel As String = Me.dgv_datos.Rows(Fila).Cells(21).Value.ToString.Trim
                                                ' A level of "NA" or an empty level turns the
                                                ' baseline grade into "SD". Any other level keeps
                                                ' the grade already in the baseline.
                                                If nivel = "NA" Then
                                                    lista_calificaciones_inicial(i).calificacion = "SD"
                                                Else
                                                    If nivel = "" Then
                                                        lista_calificaciones_inicial(i).calificacion = "SD"
                                                    Else  'significa que ya tiene una calificacion
                                                        'no hacer nada
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next
                                Next

                                ' Second pass writes every matched student's baseline grade into
                                ' promedio_parcial and its SD type into reg_adm_promedio_parcial. Afterwards promedio_parcial
                                ' equals the baseline for those rows.
                                For i As Integer = 0 To lista_calificaciones_inicial.Count - 1
                                    Dim alumno As CALXALUMNO = lista_calificaciones_inicial(i)
                                    Dim CLAVE As String = alumno.clave_unica
                                    For Fila As Short = 0 To Me.dgv_datos.RowCount - 1
                                        If Me.dgv_datos.Rows(Fila).Cells(1).Value IsNot DBNull.Value Then
                                            If Me.dgv_datos.Rows(Fila).Cells(1).Value.ToString.Trim = CLAVE Then
                                                'asignar calificacion
                                                Me.dgv_datos.Rows(Fila).Cells("promedio_parcial").Value = alumno.calificacion
                                                ' The SD type is derived from the same baseline
                                                ' grade, so the two cells of a matched row always
                                                ' agree with each other.
                                                Me.dgv_datos.Rows(Fila).Cells("reg_adm_promedio_parcial").Value = OBJ_COMUNES_CALIF.Regresa_TipoSDxCalificacion(alumno.calificacion, Nothing)
                                            End If
                                        End If
                                    Next
                                Next

                            End If
                        End If
                    End If


                    ' The cursor is moved to the capture row only when level three is not set;
                    ' otherwise it stays where the capture start left it.
                    If Not nivel_tres Then
                        Ubica_Renglon_Captura(Me.columna_activa_habilitada, Me.iniciar_validacion, Me.dgv_datos, Me.col_modificando, Me.ren_modificando)
                    End If

                    error_inspecciona = ""
                    ' The school cycles are required to go on. When the query reports an error,
                    ' the form closes with SALIR_ERROR.
                    DT_fechas_ciclo_escolar = OBJ_COMUNES_CALIF.Regresa_CiclosEscolares_BD(error_inspecciona, My.Settings.conexion)
                    If error_inspecciona <> "" Then
                        MessageBox.Show(error_inspecciona & " el programa será cerrado. ", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        salirr = Comunes.SALIDA.SALIR_ERROR
                        Me.Close()
                        ' The Return stops the initial dates from being recorded and the baseline
                        ' comparison from running on a form that is already closing.
                        Return
                    End If

                    ' The dates shown right after loading are kept so they can be told apart from
                    ' dates the user chooses later.
                    fecha_aplicacion_inicial = Me.dtp_fecha_aplicacion.Value
                    fecha_entrega_inicial = Me.dtp_fecha_entrega.Value

                    ' parcialesxmateria × 2 + 3 is the column that follows the partials, the same
                    ' value Regresa_ColumnaxTipoExamen gives for ordinario. With 3 partials it is
                    ' 9. Outside ordinario the comparison reads the grade from that column and the
                    ' absences from the next one (10).
                    Dim TOTAL_COLUMNAS_PARCIALES As Integer = (Me.parcialesxmateria * 2) + 3
                    ' In ordinario, faculty 020 compares nothing and faculty 009 skips every
                    ' student. Other faculties compare column 9. Rows that differ turn light
                    ' green, and a read error is also counted as a change.
                    If Hubo_Cambios_Calificaciones2(Me.dgv_datos, lista_calificaciones_inicial, ordinario, TOTAL_COLUMNAS_PARCIALES, Me.facultad, Me.plan, carrera) Then
                        Me.tb_errores.Text = "ALGUNAS CALIFICACIONES CAMBIARON, FAVOR DE GUARDAR PARA REGISTRAR LOS CAMBIOS."
                        Me.tb_errores.ForeColor = Color.Green
                        Me.tb_errores.Refresh()
                    End If

                End If       'Else de la linea -> llamamos a Regresa columna

            Else
                MessageBox.Show("NO es posible capturar/modificar las calificaciones para este exámen." & Chr(13) & Chr(10) & Chr(13) & Chr(10) & "Existen calificaciones que no han sido publicadas por el Profesor. Es necesario que las PUBLIQUE.", "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                salirr = Comunes.SALIDA.SALIR_ERROR
                Me.Close()
            End If

        Else
            ' salirr is not set on this path, so it keeps the CANCELADO value the constructor gave
            ' it.
            MessageBox.Show("NO se encontraron datos", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' The constructor stores the capture keys in fields, resets the counters and sets the faculty
    ''' extras. Faculty 009 gets sumar_reg_administrativo 1 and suma_extra_medicina 4, faculty 020
    ''' gets 1 and 0, and every other faculty gets 0 and 0. b_cancelar and b_ordinario start
    ''' disabled.
    ''' </summary>
    Public Sub New(ByVal cadena_conexion As String, ByVal ciclo_escolar As String, ByVal priodo As String, ByVal cve_materia As String, ByVal grupo As String, ByVal rpeprofesor As String, ByVal nombre_captura As String, ByVal tipo_examen_capturar As Comunes.TIPOSEXAMEN_MEDICINA, ByVal nombre_materia As String, ByVal nombre_profesor As String, ByVal horario As String, ByVal nivel_materia1 As Short, ByVal parcialesxmateria1 As Short, ByVal ordinario1 As Boolean, ByVal carrera1 As String, ByVal plan1 As Short, ByVal facultad1 As String, ByVal grado As Char, ByVal obj_caso_ponderacion1 As Short)
        InitializeComponent()
        salirr = Comunes.SALIDA.CANCELADO
        ' This Comunes instance lives only until Load, which builds a new one.
        OBJ_COMUNES_CALIF = New Comunes
        obj_FpreguntaOrdinario = New FpreguntaOrdinario
        obj_estado_programa = Comunes.ESTADO_PROGRAMA.CAPTURA
        listaValoresPromedioParcialAntes = New List(Of PromedioParcialAntesModificar)
        obj_caso_ponderacion = CType(obj_caso_ponderacion1, Comunes.CASOS_PONDERACION)
        clave_ciclo_escolar = ciclo_escolar
        periodo = priodo
        clave_materia = cve_materia
        clave_grupo = grupo
        rpe_profesor = rpeprofesor
        captura_calificacion = nombre_captura
        ' The exam type is kept as a Short so the comparisons below can use plain numbers. The
        ' ordinario block may still replace it.
        obj_tipo_examen = CShort(tipo_examen_capturar)
        nivel_materia = nivel_materia1
        parcialesxmateria = parcialesxmateria1
        ordinario = ordinario1
        carrera = carrera1
        plan = plan1
        facultad = facultad1
        clave_grado = grado
        suma_extra_medicina = 0
        If facultad = "020" OrElse facultad = "009" Then
            sumar_reg_administrativo = 1
            If facultad = "009" Then
                suma_extra_medicina = 4
            End If
        Else
            sumar_reg_administrativo = 0
        End If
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
        Me.b_ordinario.Enabled = False
        Me.b_ordinario.Refresh()
        ' The connection string passed in is stored in the settings before sqlconexion is created
        ' from My.Settings.conexion.
        My.Settings.ChangeConnectionString = cadena_conexion
        sqlconexion = New SqlConnection(My.Settings.conexion.ToString)
        Habilita_Controles_Parciales(ordinario, Me.chb_no_faltas, Me.gb_no_clases)
        ' Ordinario with exam type 1 enables the ordinario group and disables the classes group.
        ' For faculties 009 and 092 the exam type is then replaced by 9, so everything after this
        ' uses 9, not the value passed in.
        If ordinario Then
            If obj_tipo_examen = 1 Then
                Me.gb_ordinario.Enabled = True
                Me.gb_no_clases.Enabled = False
                If facultad = "009" OrElse facultad = "092" Then
                    If obj_tipo_examen = 1 Then
                        obj_tipo_examen = 9
                    End If
                End If
            End If
        End If
        Me.lab_materia.Text = nombre_materia
        Me.lab_materia.Refresh()
        Me.lab_profesor.Text = nombre_profesor
        Me.lab_profesor.Refresh()
        Me.lab_horario.Text = horario
        Me.lab_horario.Refresh()
        ' Load checks this flag before locking faculty 009's cells, so it must be set here before
        ' Load runs.
        bandera_es_servicio_social = False
    End Sub

    ''' <summary>
    ''' Every key goes to the shared handler first. When it answers CONDICION (2), capture stops:
    ''' the grid becomes read-only and validation turns off. Returning False without calling the
    ''' base lets the key continue to the focused control's normal handling.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Dim es_condicion As Boolean
        es_condicion = (Me.Codigo_ProcessCmdKey(Me.dgv_datos, Me.col_modificando, Me.ren_modificando, Me.obj_areas, Me.area_materia, Me.iniciar_validacion, msg, keyData, Me.obj_tipo_examen, Me.clave_ciclo_escolar, Me.periodo, Me.clave_materia, Me.clave_grupo, Me.rpe_profesor, Me.captura_calificacion, Me.tb_no_acta, Me.dtp_fecha_aplicacion, Me.lab_guardando, Me.modifico, Me.obj_tipo_validacion, Me.departamento, Me.nivel_servicio_social, Me.nivel_materia, Me.DT_Ingles) = RET_VAL.CONDICION)
        If es_condicion Then
            Deshabilita_Controles(0)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Ends the capture: the grid becomes read-only and validation stops (0, when the key handler
    ''' reports a condition); after a save (1) the stage buttons, dates and classes are locked too.
    ''' </summary>
    Private Sub Deshabilita_Controles(ByVal opcion As Short)
        Me.iniciar_validacion = False
        Me.dgv_datos.ReadOnly = True
        If opcion = 1 Then
            Me.gb_guardar.Enabled = False
            Me.gb_ordinario.Enabled = False
            Me.gb_no_clases.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' The partial-average, partial-ordinario and ordinario buttons share this handler. In
    ''' ordinario with exam type ORD the weighted ordinario is recomputed and written into the grid
    ''' before saving.
    ''' </summary>
    Private Sub b_guardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_prom_parcial.Click, b_parc_ordinario.Click, b_ordinario.Click
        Dim ocurrio_error As Boolean = False
        Dim hayCalificaciones As Boolean = False
        Dim calificaciones_promedio_parcial As Boolean = False
        ' The weighted ordinario is the average of the partial average and the ordinary exam.
        If Me.ordinario AndAlso Me.obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.ORD Then
            Dim inserto As Comunes.INSERTO_PONDERACION
            Dim regreso As Boolean = False
            Dim mensaje As String = Calcular_Promedio_Parcial_o_Parcial_Ordinario_MEDICINA(Me.ds_datos.Tables(1), Me.ds_datos.Tables(0), Me.parcialesxmateria, Me.ordinario, Me.facultad, Me.obj_tipo_examen, False, False, True, Me.col_modificando, True, Me.lPonderaciones_Grupos_Anteriores, Me.DS_CalificacionesAlumnos)
            ' The recalculation message is only shown, and the grid insertion that follows still
            ' runs.
            If mensaje <> "" Then MessageBox.Show(mensaje, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.dgv_datos = Inserta_lPonderacion_DataGridCYBEFEN(Me.DS_CalificacionesAlumnos, Me.dgv_datos, Me.col_modificando, True, True, False, inserto, regreso, Me.ds_datos, Me.clave_materia)
        End If
        ' AndAlso evaluates left to right, so the save always runs first. A correction is ended
        ' only when the save returns True, the form is in Correccion_Calificaciones and the exam
        ' is a partial ordinario or ID_PARCIAL.
        If Codigo_b_guardar(Me.dgv_datos, Me.obj_tipo_examen, Me.clave_ciclo_escolar, Me.periodo, Me.clave_materia, Me.clave_grupo, Me.rpe_profesor, Me.captura_calificacion, Me.lab_guardando, Me.modifico, Me.DT_Inscripciones, Me.DT_Faltas, Me.ordinario, calificaciones_promedio_parcial, Me.dtp_fecha_entrega.Value.ToString(), Me.chb_no_acta, Me.tb_no_acta, Me.dtp_fecha_entrega.Value.ToString(), hayCalificaciones, Me.lPonderaciones_Grupos_Anteriores, Me.DS_CalificacionesAlumnos, ocurrio_error, Me.dtp_fecha_aplicacion.Value.ToString()) AndAlso Me.obj_estado_programa = Comunes.ESTADO_PROGRAMA.Correccion_Calificaciones AndAlso (Me.obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.PARCIAL_ORDINARIO OrElse Me.obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.ID_PARCIAL) Then
            Termina_Correccion()
        End If
    End Sub

    Private Sub b_salir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_salir.Click
        ' With no changes, exiting asks for confirmation and sets SALIR or NO_DEFINIDO. With
        ' changes it asks only in FASE_MODIFICACION. In any other state with changes the click
        ' does nothing.
        Codigo_b_salir(Me, sender, Me.salirr, Me.modifico, Me.obj_estado_programa)
    End Sub

    Private Sub b_cancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_cancelar.Click
        Codigo_b_cancelar(Me.dgv_datos, Me.obj_tipo_examen, Me.clave_ciclo_escolar, Me.periodo, Me.clave_materia, Me.clave_grupo, Me.rpe_profesor, Me.captura_calificacion, Me.tb_no_acta.Text, Me.dtp_fecha_aplicacion.Value.ToString(), Me.col_modificando, Me.ren_modificando, Me.lab_guardando, Me.modifico, Me.no_clases_impartidas)
    End Sub

    ''' <summary>
    ''' Ends a correction once the corrected exam is saved (after a partial average, the ordinary
    ''' exam that its correction emptied is put back first): the weighted ordinario is worked out
    ''' again from the grid's partial average and ordinary exam and rewritten in the kardex under
    ''' the acta it had; the extraordinario and titulo that the new grade no longer needs are
    ''' deleted and reloaded.
    ''' </summary>
    Private Sub Termina_Correccion()
        ' The column of the weighted ordinario is parcialesxmateria × 2 + 7. With 3 partials that
        ' is 13, and column 11 (13 − 2) is where the corrected partial ordinario is put back.
        Dim columna_OP As Short = Me.parcialesxmateria * 2 + 7
        If Me.obj_tipo_examen = Comunes.TIPOSEXAMEN_MEDICINA.ID_PARCIAL Then
            Me.dgv_datos = Volver_LLenar_Columnas_Corregidas(Me.dgv_datos, Me.lista_correcciones, Comunes.TIPOSEXAMEN_MEDICINA.PARCIAL_ORDINARIO, columna_OP - 2)
        End If
        ' The table has two rows per student: the partial average as numero_parcial 9 and the
        ' partial ordinario as 10. For example, 30 students give 60 rows.
        Dim DT As New DataTable
        DT.Columns.Add("clave_unica")
        DT.Columns.Add("calificacion")
        DT.Columns.Add("numero_parcial", GetType(Integer))
        For Each renglon As DataGridViewRow In Me.dgv_datos.Rows
            DT.Rows.Add(renglon.Cells("clave_unica").Value, renglon.Cells("promedio_parcial").Value, 9)
            DT.Rows.Add(renglon.Cells("clave_unica").Value, renglon.Cells("parcial_ordinario").Value, 10)
        Next
        ' DS_CalificacionesAlumnos is replaced, so the ponderation below is computed only from the
        ' grid values just gathered.
        Me.DS_CalificacionesAlumnos = New DataSet
        Me.DS_CalificacionesAlumnos.Tables.Add(DT)
        Dim inserto As Comunes.INSERTO_PONDERACION
        Dim regreso As Boolean = False
        Me.dgv_datos = Inserta_lPonderacion_DataGridCYBEFEN(Me.DS_CalificacionesAlumnos, Me.dgv_datos, columna_OP, True, True, True, inserto, regreso, Me.ds_datos, Me.clave_materia)
        Dim fecha As String = Me.dtp_fecha_entrega.Value.ToString()
        ' The delivery date is passed for both date arguments, and the kardex grades are removed
        ' under the ordinario type and the acta recorded at load.
        Me.dgv_datos = EliminarCalificacionesKardex_x_Correccion(Me.dgv_datos, fecha, Me.actaInicial, fecha, Comunes.TIPOSEXAMEN_MEDICINA.MEDICINA_ORDINARIO, Me.clave_ciclo_escolar, Me.periodo, Me.clave_grupo, Me.rpe_profesor, Me.captura_calificacion, Me.ordinario, False)
        ' Item 2 of lista_correcciones holds the earlier grades. Each one is matched to its grid
        ' row by clave_unica, and its old grade is compared with the row's new ordinario; every
        ' match opens its own connection.
        For Each anterior As Comunes.CORRECIONES In CType(Me.lista_correcciones(2), ArrayList)
            For Each renglon As DataGridViewRow In Me.dgv_datos.Rows
                If CStr(renglon.Cells("clave_unica").Value) = CStr(anterior.clave_unica) Then
                    Verificar_Calificaciones_Extra_TituloxAlumnosyTipoExamen(anterior.clave_unica, Me.clave_ciclo_escolar, Me.periodo, Me.clave_grupo, Me.clave_materia, Me.rpe_profesor, CStr(anterior.calificacion), CStr(renglon.Cells("ordinario").Value), renglon.Cells("cve_plan_estudios").Value, renglon.Cells("cve_carrera").Value, renglon.Cells("generacion").Value, New SqlConnection(My.Settings.conexion))
                End If
            Next
        Next
        ' After the deletions, the extraordinario and titulo grades are reloaded so the grid shows
        ' what remains in the database.
        Actualiza_Calificaciones_DataGridView_ExtraTitulo(Me.clave_materia, Me.clave_grupo, Me.clave_ciclo_escolar, Me.periodo, Me.rpe_profesor, Me.dgv_datos, New SqlConnection(My.Settings.conexion))
        ' Going back to Sin_caso stops the next save from ending the correction a second time,
        ' because b_guardar_Click checks for Correccion_Calificaciones.
        Me.obj_estado_programa = Comunes.ESTADO_PROGRAMA.Sin_caso
    End Sub

End Class
