Imports ComunesCalif.Comunes.SALIDA

Partial Public Class FCapturaCalificaciones_Brasatro
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Loads DS_Datos and works out the capture settings. DS_Datos is read by position: table 0
    ''' must have rows, table 4 gives area and department from its first row, 5 goes to
    ''' Regresa_No_Clases_Parciales, 6 becomes DT_Inscripciones, 7 DT_Faltas, 8 gives the
    ''' social-service level and 9 the exams per partial. The ByRef parameters shadow the fields
    ''' with the same names, so their results reach only the caller's variables. parcialesxmateria,
    ''' DT_plan_estudios, DT_Faltas, DT_Inscripciones and salirr are written to the fields.
    ''' facultad, carrera and plan are read from the fields and must be set first.
    ''' Regresa_No_Clases_Parciales sees obj_tipo_examen before Ajustar_Obj_Tipo_Examen_inicial
    ''' replaces it.
    ''' </summary>
    Private Function Cargar_Datos(ByRef DS_Datos As DataSet, ByVal clave_ciclo_escolar As String, ByVal perido As String,
                                  ByVal clave_grupo As String, ByVal clave_materia As String, ByRef area_materia As Integer,
                                  ByRef no_clases_p1 As Short, ByRef mostrar_dialgo As Boolean, ByRef no_clases_impartidas As Short,
                                  ByRef departamento As Short, ByRef nivel_servicio_social As Short, ByVal ordinario As Boolean,
                                  ByRef obj_tipo_examen As Short,
                                  ByRef existen_parciales As ComunesCalif.Comunes.HAY_PARCIALES,
                                  ByRef publicada_promedio_parcial As Boolean, ByRef publicada_parcial_ordinario As Boolean,
                                  ByRef publicada As Boolean, ByRef DT_Ingles As DataTable,
                                  OBJ_COMUNES_CALIF As ComunesCalif.Comunes) As Boolean

        Me.sqlconexion = New SqlClient.SqlConnection(My.MySettings.Default.conexion)

        '***************************************************************************************************************************
        '********************************** CADA QUE COMIENZE LA CARGA DEL FORMULARIO SE TRAEN *****************************
        '*****************************************todas las calificaciones promedio parcial *****************************************
        '**************************************************************************************************************************
        DS_Datos = OBJ_COMUNES_CALIF.Consulta_Capturas_BD(clave_ciclo_escolar, perido, clave_grupo, clave_materia, "", CShort(IIf(ordinario = True, 1, 0)), My.MySettings.Default.conexion)

        '************************************************************************************************************
        '********************** SE VALIDA QUE HAYA DATOS EL RESULTADO DE LA BD *****************************
        '************************************************************************************************************
        If DS_Datos Is Nothing OrElse DS_Datos.Tables(0).Rows.Count = 0 Then
            ' Codigo_FormClosing cancels a close while the salirr it is given is NO_SALIR, so this
            ' field is set to SALIR before Close to keep that check from refusing it.
            salirr = SALIDA.SALIR 'DEBIDO A QUE REVENTABA AL INTENTAR CERRAR EL FORMULARIO, ENTON AL MENOS QUE SEAN DADOS EL VISTO BUENO A LOS ALUMNOS PARA CAPTURAR LAS CALIFICACIONES PUEDEN GUARDAR CAPTURAS DE ALUMNOS INEXISTENES
            Me.Close()
            Return False
        End If

        '***************************************************************************************************************************
        '********************** TRAER TODAS LAS CLAVES DE AUSENTE Y DISPENSA PARA INGLES *****************************
        '******************************************************************************************************************
        DT_Ingles = OBJ_COMUNES_CALIF.Regresa_Claves_Ingles_TE(My.MySettings.Default.conexion, "")

        '*****************************************************************************************************
        '********************** VALIDAR QUE E TRAJERARON LAS CVES AUSENTE Y DISPENSA *****************************
        '****************************************************************************************************
        If DT_Ingles Is Nothing OrElse DT_Ingles.Rows.Count = 0 Then
            ' Set to SALIR for the same reason as on the empty-data check above.
            salirr = SALIDA.SALIR 'DEBIDO A QUE REVENTABA AL INTENTAR CERRAR EL FORMULARIO, ENTON AL MENOS QUE SEAN DADOS EL VISTO BUENO A LOS ALUMNOS PARA CAPTURAR LAS CALIFICACIONES PUEDEN GUARDAR CAPTURAS DE ALUMNOS INEXISTENES
            Me.Close()
            Return False
        End If

        '*****************************************************************************************************
        '********************** TRAER AREA A LA  QUE DE VA CAPTURAR LAS CALIFICACIONES *****************************
        '****************************************************************************************************
        If Compartida.Regresa_Area(DS_Datos.Tables(4), area_materia) = False Then
            ' Unlike the two checks above, this failure and the ones below return False without
            ' setting salirr or closing the form.
            Return False
        End If

        '*****************************************************************************************************
        '********************** TRAER CVE DEPARTAMENTO *****************************
        '****************************************************************************************************
        If DS_Datos.Tables(4) IsNot Nothing AndAlso DS_Datos.Tables(4).Rows.Count > 0 Then
            'LO HAGO PARA AUNQUE SE DEFINA NO MOSTRAR LOS BOTONES DE RECHAZAR SOLICITAR REVISION Y SATISFACTORIO, EN ESTE ANALISIS SE VALIDAN Y SE RESTE COMPLETAMENTE
            departamento = DS_Datos.Tables(4).Rows(0).Item("clave_departamento")
        Else
            Return False
        End If

        '*****************************************************************************************************
        '***** REGRESA NIVEL SERVICIO SOCIAL DE LA MATERIA EN CASO DE QUE SEA SERVICIO SOCIAL *********
        '****************************************************************************************************
        'La tabla 8 se traer vacio siempre y cuando la materia a cargar  NO sea de Servicio Social
        If OBJ_COMUNES_CALIF.Regresa_NivelServicioSocial(DS_Datos.Tables(8), nivel_servicio_social) = False Then
            Return False
        End If

        '*****************************************************************************************************
        '********************************* regresa PARCIALES POR MATERIA ****************************
        '*****************************************************************************************************
        If facultad = "824" Then
            '**************************** LEY LAS ROVALORACIONES EN CMN ES LA MATERIA Y NO LOS PARCIALES
            parcialesxmateria = CShort(OBJ_COMUNES_CALIF.ObtenerNumeroParciales(clave_materia, plan, carrera, My.MySettings.Default.conexion.ToString()))
        Else
            '*****************************************************************************************************
            '********************************* regresa PARCIALES POR MATERIA ****************************
            '*****************************************************************************************************
            If Regresa_NumeroExamenesxParcial(DS_Datos.Tables(9), parcialesxmateria) = False Then
                ' Only the path for faculties other than "824" can fail here. For "824" the count
                ' comes from ObtenerNumeroParciales through CShort, with no check.
                Return False
            End If
        End If

        '*****************************************************************************************************
        '********************* TRAER EL PLAN DE ESTUDIOS COMPLETO  *****************************
        '****************************************************************************************************
        DT_plan_estudios = OBJ_COMUNES_CALIF.Consulta_MateriasxPlaneEstudioxCarreraxPlan_TE(carrera, plan, My.MySettings.Default.conexion, "")

        '*****************************************************************************************************
        '********************* VALIDAR QUE LA CONSULTA ANTERIOR HAYA DADO RESULTADOS *************
        '****************************************************************************************************
        If DT_plan_estudios Is Nothing Then
            ' Only Nothing stops the load; an empty plan table is accepted.
            Return False
        End If

        '*****************************************************************************************************
        '********************* DEFINIR SI LA MATERIA TIENE PARCIALES Y VALIDACIONES O NO  *****************************
        '****************************************************************************************************
        existen_parciales = OBJ_COMUNES_CALIF.Regresa_HayParciales(DS_Datos, parcialesxmateria)

        '*****************************************************************************************************
        '********************* TRAER NO_CLASES_P1, HASTA EL PARCIAL INCLUYENTE EN CASO DE QUE LA INSCRIPCION PERDIO SU VIGENCIA ***********
        '****************************************************************************************************
        Regresa_No_Clases_Parciales(DS_Datos.Tables(5), no_clases_p1, obj_tipo_examen)

        '*****************************************************************************************************
        '********************* REGRESA DT DE FALTAS  *****************************
        '****************************************************************************************************
        If DS_Datos.Tables(7) IsNot Nothing AndAlso DS_Datos.Tables(7).Rows.Count > 0 Then
            ' An empty absence table is stored as Nothing, so code that reads DT_Faltas must test
            ' for Nothing rather than for zero rows.
            DT_Faltas = DS_Datos.Tables(7)
        Else
            DT_Faltas = Nothing
        End If


        '*****************************************************************************************************
        '********************* REGRESA DT DE INSCRIPCIONES  *****************************
        '****************************************************************************************************
        If DS_Datos.Tables(6) IsNot Nothing AndAlso DS_Datos.Tables(6).Rows.Count > 0 Then
            ' The same rule applies to DT_Inscripciones: an empty table becomes Nothing.
            DT_Inscripciones = DS_Datos.Tables(6)
        Else
            DT_Inscripciones = Nothing
        End If


        '*****************************************************************************************************
        '********************* DEFINIR EL TIPO DE EXAMEN QUE SE UTILIZA AL ENTRAR AL FORMULARIO   *****************************
        '****************************************************************************************************
        If ordinario Then obj_tipo_examen = Ajustar_Obj_Tipo_Examen_inicial(obj_tipo_examen)

        '*****************************************************************************************************
        '********************* MOSTRAR DIALOGO PARA CAPTURAR CLASES IMPARTIDAS   *****************************
        '****************************************************************************************************
        'DEBIDO A QUE SE TIENE QUE MANDAR A GENERAR EL ACTA AUTOMATICAMENTE CUANDO SE GUARDA LA ULTIMA CALIFICACION DE PARCIAAL
        '*****************************************************************************************************
        'SI EL PARCIAL QUE SE ESTA TRATANDO ES EL ULTIMO O TRABAJA EL ALGORITMO O TERMINA (CORRECTAMENTE O INCORRECTAMENTE)
        'NO SE MANDARA LLAMAR ESTA FUNCION
        If ordinario = False Then 'Conservo esta validacion pra evitar lanzar el formulario de clases impartidas cuando es materia integradora por ejemplo fisica
            ' Runs only when the load is not ordinario. For ordinario, mostrar_dialgo and
            ' no_clases_impartidas keep whatever the caller passed in.
            Mostrar_Diagolo_NumeroParciales(parcialesxmateria, mostrar_dialgo, no_clases_impartidas, ordinario, Me.lab_no_clases, Me.tb_no_clases, Me.chb_no_faltas, Me.obj_tipo_examen, Me.no_clases_p1)
        End If

        Return True
    End Function


    ''' <summary>
    ''' Builds the grid table, fills it and sets the existence flags through LLena_DT_datagrid, and
    ''' only then finishes configuring the grid. It reads the field obj_tipo_examen, while dgv_datos
    ''' here is the ByRef parameter.
    ''' </summary>
    Private Function Preparar_Datos(ByRef dgv_datos As DataGridView,
                                    ByVal clave_ciclo_escolar As String,
                                    ByVal periodo As String,
                                    ByVal clave_grupo As String,
                                    ByVal clave_materia As String,
                                    ByVal area_materia As Integer,
                                    ByVal DS_dATOS As DataSet,
                                    ByRef no_acta_ord As String,
                                    ByRef fecha_acta_ord As String,
                                    ByVal parcialesxmateria As Short,
                                    ByVal facultad As String,
                                    ByRef existen_calificaciones As Boolean,
                                    ByVal ordinario As Boolean, ByRef existe_parcial_ordinario As Boolean,
                                    ByRef existe_promedio_parcial As Boolean, ByRef existe_ordinario As Boolean,
                                    ByRef existe_parciales As Boolean, ByRef existe_parcial_extraordinario As Boolean) As Boolean
        '*****************************************************************************************************
        '************************************ CREAR EL GRID  *****************************
        '****************************************************************************************************
        Dim DT_datagrid As DataTable = Crea_DataGridView(dgv_datos, parcialesxmateria)

        '*****************************************************************************************************
        '********************* INCERTAR DATOS AL GRID *****************************
        '****************************************************************************************************
        ''********************* SI EXISTEN CALIFICACIONES DE ALUMNOS ESTA INF NA SE TENDRIA QUE CARGA EN LA TABLA dgv_datos
        DT_datagrid = LLena_DT_datagrid(DT_datagrid, DS_dATOS, obj_tipo_examen, existen_calificaciones, no_acta_ord, fecha_acta_ord, facultad, parcialesxmateria, ordinario, existe_parcial_ordinario, existe_promedio_parcial, existe_ordinario, existe_parciales, existe_parcial_extraordinario, dgv_datos)

        '*****************************************************************************************************
        '************ VALIDAR QUE SE HAYA CREADO EL DT, Y QUE NO HAYA HABID ERROR CON LOS CASTEOS *****
        '****************************************************************************************************
        If Estan_Pendientes_Publicar(existen_calificaciones, DS_dATOS, obj_tipo_examen, ordinario) = False Then
            ' On this failure Finaliza_Configuracion_DataGridView does not run, so the grid stays
            ' as Crea_DataGridView and LLena_DT_datagrid left it.
            Return False
        End If

        '*****************************************************************************************************
        '********************* CONFIGURAR GRID *****************************
        '****************************************************************************************************
        dgv_datos = Finaliza_Configuracion_DataGridView(DT_datagrid, dgv_datos)

        Return True
    End Function

    Private Function Cargar_DatagridView(ByRef datagridview_datos As DataGridView, ByRef col_modificando As Short, ByRef ren_modificando As Short, ByRef iniciar_validacion As Boolean, ByRef salirr As ComunesCalif.Comunes.SALIDA, ByRef invalidar As Boolean, ByRef area_materia As Integer, ByRef modifico As Boolean, ByVal DS_Datos As DataSet, ByRef no_clases_impartidas As Short, ByRef no_clases_p1 As Short, ByVal mostrar_dialogo As Boolean, ByRef no_acta_ord As String, ByRef fecha_acta_ord As String, ByVal parcialesxmateria As Short, ByVal ordinario As Boolean, ByVal facultad As String, ByRef existen_calificaciones As Boolean, ByRef existe_parcial_ordinario As Boolean, ByRef existe_promedio_parcial As Boolean, ByRef existe_ordinario As Boolean, ByRef existe_parciales As Boolean, ByRef existe_parcial_extraordinario As Boolean, ByVal clave_ciclo_escolar As String, ByVal periodo As String, ByVal clave_materia As String, ByVal clave_grupo As String, ByVal obj_tipo_examen As ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA) As Boolean

        ' dgv_datos here is the form's WithEvents field, not a parameter, so handlers bound to it
        ' with Handles follow the grid passed in. Preparar_Datos then works on this field.
        dgv_datos = datagridview_datos

        '*****************************************************************************************************
        '********************* PREPARAR TODOS LOS DATOS PREVIO A PONERLOS EL GRID  *****************************
        '****************************************************************************************************
        If Preparar_Datos(dgv_datos, clave_ciclo_escolar, periodo, clave_grupo, clave_materia, area_materia, DS_Datos, no_acta_ord, fecha_acta_ord, parcialesxmateria, facultad, existen_calificaciones, ordinario, existe_parcial_ordinario, existe_promedio_parcial, existe_ordinario, existe_parciales, existe_parcial_extraordinario) = False Then
            Return False
        End If

        ' Finaliza_Configuracion_DataGridView's result was assigned to the field, so the caller's
        ' reference is pointed at that same grid. On the failure return above, the field has
        ' already changed but the caller's reference has not.
        datagridview_datos = dgv_datos
        '*****************************************************************************************************
        '********************* PREGUNTAR POR CLASES IMPARTIDAS AL CENTRO DOCENTE  *****************************
        '****************************************************************************************************
        Mostrar_Dialogo_NoClases(mostrar_dialogo, ordinario, obj_tipo_examen, iniciar_validacion, no_clases_impartidas, no_clases_p1)

        Return True
    End Function

    Private Sub Asignar_Clases_Impartidas(ByVal obj_tipo_examen As ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA)
        ' Reads the field no_clases_impartidas, not a parameter. The Short converts to its text
        ' implicitly, so 32 shows as "32", and Refresh repaints the box at once.
        tb_no_clases.Text = no_clases_impartidas
        tb_no_clases.Refresh()
    End Sub

    ''' <summary>
    ''' Picks the first cell to capture in column col_habilitar, focuses the grid, sets which cells
    ''' are editable and then turns validation on. An empty grid closes the form instead.
    ''' </summary>
    Private Sub Codigo_Iniciar_Captura(ByVal col_habilitar As COLUMNAS,
                                       ByRef iniciar_validacion As Boolean, ByRef dgv_datos As DataGridView, ByRef col_modificando As Short,
                                       ByRef ren_modificando As Short, ByVal no_clases_impartidas As Short)
        '*************************************************
        '**************** DEFINIR LA COLUMNA DEL GRID A LA CUAL SE LE PUEDE DE CAPTURAR EL VALOR *********
        '******************************************************************************************************
        col_modificando = col_habilitar
        ren_modificando = 0

        If dgv_datos.Rows.Count > 0 Then
            '************************************************************************************************ 
            '*********************** DEFINIR RENGLON A PARTIR DEL CUAL SE VA A CAPTURAR EL VALOR  ************
            '*********************** SI EXISTE UNA CALIFICACION VALIDA DE ORIGEN, SE BUSCA EL PRIMER RENGLON  ********
            '*********************** QUE DIFIERA DE SD. SI NO EXISTEN CALIFICACIONES SE UTILIZA EL RENGLON 0 ***************
            'IMPORTANTE FACULTAD CMN SE RESPETA EL RENGLON RETORNADO EN LA FUNCION PORQUE NO SE SABE
            If Not (facultad <> "020" AndAlso facultad <> "009") OrElse facultad = "824" Then
                ' Reached only when facultad is "020", "009" or "824"; every other faculty keeps
                ' row 0 from above.
                Dim kren As Short = ren_modificando
                Dim calificacion_valida As Boolean = False
                Dim jren As Short

                ' kren, not jren, is the row read. jren only caps the loop at RowCount passes, and
                ' since kren equals jren on every pass, the row read is always in range. The scan
                ' stops at the first cell that is DBNull or whose trimmed text is not "SD"; with
                ' cells "SD", "SD", "8" it stops at kren = 2.
                For jren = 0 To dgv_datos.RowCount - 1
                    If dgv_datos.Rows(kren).Cells(col_habilitar).Value IsNot DBNull.Value AndAlso dgv_datos.Rows(kren).Cells(col_habilitar).Value.ToString.Trim() <> "SD" Then
                        calificacion_valida = True
                        Exit For
                    ElseIf dgv_datos.Rows(kren).Cells(col_habilitar).Value Is DBNull.Value Then
                        calificacion_valida = True
                        Exit For
                    Else
                        kren += 1
                    End If
                Next

                ' When every cell is "SD" the loop ends with kren equal to RowCount, one past the
                ' last row, so row 0 is used instead.
                If calificacion_valida = True Then
                    ren_modificando = kren
                Else
                    ren_modificando = 0
                End If
                dgv_datos.Rows(ren_modificando).Cells(col_habilitar).Selected = True
            Else
                dgv_datos.Rows(ren_modificando).Cells(col_habilitar).Selected = True
            End If

            '************************************************************************************************ 
            '************************* PONER EL FOCO EN EL GRID PARA INICIAR LA CAPTURA ************
            '**********************************************************************************************
            dgv_datos.Focus()

            '**********************************************************************************************
            '********************semestre pasado dar FLE SE DESHABILITA LA COLUMNA 5 *************
            '*********************************************************************************************
            'SE HABILITA POR ESTBA MODIFICANDO CFP5 PARA QUE ELEMINA LA VALIDACION DONDE CASOS COMO FLE DEL SEMETRE PASADO O DEL MISMO SEMETRE LO DESAHABILTABA AQUI, AISLADO ENCOCO Y POR ESO CRE´EQUE TENGO QUE HACERLO ASI
            If facultad = "824" Then
                ' For "824" the whole column is read-only; for other faculties it is editable.
                dgv_datos.Columns(col_habilitar).ReadOnly = True
            Else
                dgv_datos.Columns(col_habilitar).ReadOnly = False
            End If


            '**********************************************************************************************
            '********************No CLASES DE FP5 SEA SD DAR FLE SE DESHABILITA LA COLUMNA 5 *************
            '*********************************************************************************************
            If col_habilitar = COLUMNAS.FP5 Then

                ' For FP5, each row whose cell text is not "SD" is made editable cell by cell.
                ' DBNull gives empty text, so those rows count as not "SD". This loop reads the
                ' field Me.dgv_datos, not the dgv_datos parameter.
                Dim i As Integer
                For i = 0 To Me.dgv_datos.Rows.Count - 1
                    If Me.dgv_datos.Rows(i).Cells(col_habilitar).Value.ToString.Trim() <> "SD" Then
                        Me.dgv_datos.Rows(i).Cells(col_habilitar).ReadOnly = False
                    End If
                Next
            End If

        Else
            MessageBox.Show("Ocurrió un error no controlado", "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' Setting salirr to SALIR lets this Close pass the closing check. Exit Sub skips turning
            ' validation on and showing the class count.
            salirr = SALIDA.SALIR
            Me.Close()
            Exit Sub
        End If

        '******************************************************************************************************
        '********************* INDICAR AL SUB ENCENDIDO DELD OMINEO DE LAS COLUMNAS Y RENGLONES  *****
        '************** EL ANCHO Y UBICACIÓN DE LAS COLUMNAS Y RENGLONES YA ES DOMINADO PARA CAPTURA EL VALOR  ***
        '****************************************************************************************************
        iniciar_validacion = True

        '****************************************************************************************************
        '****************ASIGNAR NO DE CLASE AL INICIAR AL FORMULARIP*********************************
        '****************************************************************************************************
        Asignar_Clases_Impartidas(obj_tipo_examen)

        ' Validation is off while b_cancelar is disabled and repainted, and on again afterwards;
        ' Codigo_ProcessCmdKey does nothing while the iniciar_validacion it receives is False.
        Me.iniciar_validacion = False
        Me.b_cancelar.Enabled = False
        b_cancelar.Refresh()
        Me.iniciar_validacion = True

    End Sub

    Private Sub Codigo_FormClosing(ByVal sender As System.Object, ByRef e As System.Windows.Forms.FormClosingEventArgs, ByVal salirr As ComunesCalif.Comunes.SALIDA, ByVal obj_tipo_examen As ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA, ByRef dgv_datos As DataGridView)
        '**************************************************************************************************
        '********************* VERIFICAR SI SE PUSO EL BOTON DE SALIR *****************************
        '********************* SI NO SE HA PULSADO EL BOTON SALIR CANCELAR EL CIERRE DE LA FORMA ***********
        '******************************************************************************************************
        If salirr = SALIDA.NO_SALIR Then
            ' Any close that is not preceded by salirr being set to a value other than NO_SALIR is
            ' cancelled here with a message.
            MsgBox("USE EL BOTÓN SALIR DEL FORMULARIO", MsgBoxStyle.Information, " BOTÓN NO DISPONIBLE")
            e.Cancel = True

            ' When an exam type is set, the cell under capture is reselected and its edit redrawn,
            ' so capture resumes where it stopped.
            If obj_tipo_examen <> TIPOSEXAMEN_MEDICINA.NO_DEFINIDO Then
                dgv_datos.Rows(ren_modificando).Cells(col_modificando).Selected = True
                dgv_datos.Focus()
                dgv_datos.RefreshEdit()
            End If
        End If
    End Sub

    Private Function Codigo_ProcessCmdKey(ByRef dgv_datos As DataGridView, ByRef col_modificando As Short, ByRef ren_modificando As Short, ByVal obj_areas As AREAS, ByRef area_materia As Integer, ByRef iniciar_validacion As Boolean, ByVal msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys, ByRef obj_tipo_examen As ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA, ByVal clave_ciclo_escolar As String, ByVal periodo As String, ByVal clave_materia As String, ByVal clave_grupo As String, ByVal rpe_profesor As String, ByVal captura_calificacion As String, ByVal tb_no_acta As TextBox, ByVal dt_fecha_acta As DateTimePicker, ByRef lab_guardando As Label, ByRef modifico As Boolean, ByRef obj_tipo_validacion As ComunesCalif.Comunes.TIPO_VALIDACION, ByRef departamento As Short, ByRef nivel_servicio_social As Short, ByVal nivel_materia As Short, ByVal DT_Ingles As DataTable) As RET_VAL

        ' While the iniciar_validacion passed in is False, nothing runs and the method returns
        ' CORRECTO.
        If iniciar_validacion = True Then
            '******************************************************************************************************
            '************************ VALIDAR SI EXISTEN RENGLONES EN DGV_DATOS  *****************************
            '*****************************************************************************************************
            Dim es_ordinario As Boolean = True

            ' es_ordinario starts as True on every key and is passed on to ValidarDatos and
            ' ValidarRenglon_Faltas_o_Parciales.
            If dgv_datos IsNot Nothing Then
                If dgv_datos.RowCount > 0 Then
                    '*****************************************************************************************************
                    '******************** PARCHE CREADO PARA QUE *************************
                    '********************NO SE TENGA QUE VOLVER A DARCLIK AL INICIO DE UNA CELDA  *************************
                    '******************************************************************************************************
                    '************* ESTA PREGUNTA SE CREO TODAVIA EN EL SEMESTRE PASADO Y HASTA EN ESTE SEMESTRE*************
                    '************* SE HACE A PROPOSITO PARA DEJAR A FORZOZO EL USO DE ESTE FORMULARIO AL PRESIONAR EL CLICK EN LA PRIMER CELDA **********
                    If dgv_datos.Focused = False AndAlso dgv_datos.IsCurrentCellInEditMode = False Then
                        ' A key that arrives while the grid neither has focus nor is editing a
                        ' cell is refused before any validation.
                        Return RET_VAL.INCORRECTO

                        '******************************************************************************************************
                        '************************* VALIDAR SI EXISTE UN ERROR CON EL TIPO DE EXAMEN  *****************************
                        '*****************************************************************************************************
                    ElseIf obj_tipo_examen = TIPOSEXAMEN_MEDICINA.NO_DEFINIDO Then
                        ' An exam type of 0 also refuses the key; closing checks for the same 0
                        ' before it reselects the cell.
                        Return RET_VAL.INCORRECTO

                    End If

                    '******************************************************************************************************
                    '************************ DEDIDIR SI SE VA A HACER VALIDACIONES  *****************************
                    '*************************************O NO SE TTIENE QUE HACER***************************************
                    '*********************************************************************TEC************************
                    Select Case keyData
                        Case Keys.Tab, Keys.Prior, Keys.Next, Keys.End, Keys.Home, Keys.Left, Keys.Right
                            ' Tab, PageUp, PageDown, End, Home, Left and Right skip validation.
                            ' They only set the form's invalidar field, and the method then
                            ' returns CORRECTO.
                            invalidar = True

                        Case Keys.Enter, Keys.Escape, Keys.Up, Keys.Down
                            If ValidarDatos(iniciar_validacion, dgv_datos, obj_areas, area_materia, col_modificando, ren_modificando, obj_tipo_validacion, obj_tipo_examen, departamento, nivel_servicio_social, nivel_materia, clave_materia, es_ordinario, DT_Ingles) = RET_VAL.CORRECTO Then
                                ' After a valid key the return value tells the moves apart. Up on
                                ' row 0, and every Down or Enter, return -1. Up on a lower row and
                                ' Escape fall through and return CORRECTO.
                                If keyData = Keys.Up Then
                                    '*****************************************************************************************************
                                    '******************1SE HABILITA LA PREGUNTA PP PAL VALIDA EL  EN RENGLON  ¡! **********************
                                    '******** TAMBIEN IF RENGLON -1*************************
                                    '*****************************************************************************************************
                                    If ren_modificando - 1 < 0 Then
                                        Return RET_VAL.NO_EJECUTA
                                    End If
                                    ren_modificando -= 1

                                Else
                                    If keyData = Keys.Down Then
                                        ' Down on the last row does not move. It formats the cell,
                                        ' checks the whole row with "DOWN" and then sets
                                        ' iniciar_validacion back to True, whatever the row check
                                        ' left in it.
                                        If ren_modificando + 1 > dgv_datos.RowCount - 1 Then
                                            Dim calificacion As String = "-1"
                                            If Es_Faltas(col_modificando, ordinario) = False Then
                                                If Not dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value Is DBNull.Value Then
                                                    ' Formatting uses the field Me.obj_tipo_examen, not
                                                    ' the obj_tipo_examen parameter. "-1" marks a cell
                                                    ' that was DBNull or a formatter result of "-1"; in
                                                    ' both cases the cell keeps what was typed. Absence
                                                    ' columns (Es_Faltas) are never formatted.
                                                    calificacion = OBJ_COMUNES_CALIF.Formatear_Calificacion_WEB(CStr(dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value), facultad, Me.obj_tipo_examen, ordinario, True)
                                                End If
                                                If calificacion <> "-1" Then
                                                    dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value = calificacion
                                                End If
                                            End If

                                            ValidarRenglon_Faltas_o_Parciales(obj_tipo_examen, dgv_datos, ren_modificando, col_modificando, obj_tipo_validacion, iniciar_validacion, "DOWN", es_ordinario, ordinario)
                                            iniciar_validacion = True

                                            If dgv_datos.Focused = True Then
                                                ' SendKeys.Send queues the {UP} keystroke, so it is
                                                ' handled after this method returns, not during it.
                                                ' It is sent only while the grid still has focus.
                                                SendKeys.Send("{UP}")
                                                dgv_datos.Rows(ren_modificando).Cells(col_modificando).Selected = True
                                                dgv_datos.Focus()
                                            End If
                                        Else
                                            ' Only the tracked row index moves here; this method
                                            ' changes no grid selection on this path.
                                            ren_modificando += 1
                                        End If
                                        Return RET_VAL.NO_EJECUTA

                                    ElseIf keyData = Keys.Enter Then
                                        If ren_modificando + 1 > dgv_datos.RowCount - 1 Then
                                            Dim calificacion_formateada As String = "-1"
                                            If Es_Faltas(col_modificando, ordinario) = False Then
                                                If Not dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value Is DBNull.Value Then
                                                    calificacion_formateada = OBJ_COMUNES_CALIF.Formatear_Calificacion_WEB(CStr(dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value), facultad, Me.obj_tipo_examen, ordinario, True)
                                                End If
                                            End If

                                            If calificacion_formateada <> "-1" Then
                                                dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value = calificacion_formateada

                                                ' For faculties "020", "009" and "824" capturing
                                                ' ordinario with exam type 1, 10 or 9, the SD type
                                                ' derived from the formatted grade goes into the
                                                ' next column. The check below leaves out "009", so
                                                ' only "020" and "824" write it, and that column
                                                ' must exist to the right of col_modificando.
                                                If (facultad = "020" OrElse facultad = "009" OrElse facultad = "824") AndAlso (ordinario = True AndAlso (Me.obj_tipo_examen = 1 OrElse Me.obj_tipo_examen = 10 OrElse Me.obj_tipo_examen = 9)) Then
                                                    If OBJ_COMUNES_CALIF Is Nothing Then
                                                        OBJ_COMUNES_CALIF = New ComunesCalif.Comunes()
                                                    End If
                                                    If facultad <> "009" Then
                                                        dgv_datos.Rows(ren_modificando).Cells(col_modificando + 1).Value = OBJ_COMUNES_CALIF.Regresa_TipoSDxCalificacion(calificacion_formateada, Nothing)
                                                    End If
                                                End If
                                                dgv_datos.RefreshEdit()
                                            End If

                                            ValidarRenglon_Faltas_o_Parciales(obj_tipo_examen, dgv_datos, ren_modificando, col_modificando, obj_tipo_validacion, iniciar_validacion, "DOWN", es_ordinario, ordinario)
                                            iniciar_validacion = True

                                            If dgv_datos.Focused = True Then
                                                SendKeys.Send("{UP}")
                                                dgv_datos.Rows(ren_modificando).Cells(col_modificando).Selected = True
                                                dgv_datos.Focus()
                                            End If
                                        Else
                                            ren_modificando += 1
                                        End If
                                        Return RET_VAL.NO_EJECUTA

                                    ElseIf keyData = Keys.Escape Then

                                    End If
                                End If
                            Else
                                ' An invalid value goes to Limpiar_Celda_ValorErroneo.
                                ' ren_modificando stays where it was, and the method still returns
                                ' CORRECTO.
                                Limpiar_Celda_ValorErroneo(dgv_datos, col_modificando, ren_modificando)
                            End If

                        ' These cases do nothing and end like any key not listed, with CORRECTO.
                        Case Keys.IMEConvert

                        Case Keys.IMENonconvert

                        Case Keys.IMEAccept

                        Case Keys.IMEModeChange

                        Case Keys.Space

                    End Select
                End If
            End If
        End If

        Return RET_VAL.CORRECTO
    End Function

    Private Sub Codigo_b_cancelar(ByRef dgv_datos As DataGridView, ByVal obj_tipo_examen As ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA, ByVal clave_ciclo_escolar As String, ByVal periodo As String, ByVal clave_materia As String, ByVal clave_grupo As String, ByVal rpe_profesor As String, ByVal captura_calificacion As String, ByVal tb_no_acta As String, ByVal dt_fecha_acta As String, ByVal col_modificando As Short, ByVal ren_modificando As Short, ByRef lab_guardando As Label, ByRef modifico As Boolean, ByVal no_clases_impartidas As Short)
        Generales.Codigo_b_cancelar(dgv_datos, obj_tipo_examen, clave_ciclo_escolar, periodo, clave_materia, clave_grupo, rpe_profesor, captura_calificacion, col_modificando, ren_modificando, lab_guardando, modifico, no_clases_impartidas)
    End Sub

    Private Function Codigo_b_guardar(ByRef dgv_datos As DataGridView, ByVal obj_tipo_examen As ComunesCalif.Comunes.TIPOSEXAMEN_MEDICINA, ByVal clave_ciclo_escolar As String, ByVal periodo As String, ByVal clave_materia As String, ByVal clave_grupo As String, ByVal rpe_profesor As String, ByVal captura_calificacion As String, ByRef lab_guardando As Label, ByRef modifico As Boolean, ByVal DT_Inscripciones As DataTable, ByVal DT_Faltas As DataTable, ByVal ordinario As Boolean, ByRef calificaciones_promedio_parcial As Boolean, ByVal fecha_entrega_calificaciones As String, ByVal chb_no_acta As CheckBox, ByVal tb_no_acta As TextBox, ByVal fecha_captura_acta As String, ByRef hayCalificaciones As Boolean, ByRef lPonderaciones_Grupos_Anteriores As ArrayList, ByRef DS_CalificacionesAlumnos As DataSet, ByRef ocurrio_error As Boolean, ByVal fecha_aplicacion_examen As String) As Boolean
        Dim guardo As Boolean = True
        Dim mensaje As String = "¿ Está seguro(a) que desea guardar ? "

        ' The warning about updating last semester's weightings is added only when previous-group
        ' weightings exist and the save is ordinario with exam type 1.
        If lPonderaciones_Grupos_Anteriores IsNot Nothing AndAlso lPonderaciones_Grupos_Anteriores.Count > 0 Then
            If ordinario = True AndAlso obj_tipo_examen = TIPOSEXAMEN_MEDICINA.ORD Then
                mensaje = "A continuación, se guardarán las calificaciones de ORDINARIO PONDERADO de este semestre, y serán actualizadas las PONDERACIONES del grupo del semestre pasado." & vbCrLf & vbCrLf & mensaje
            End If
        End If

        If MessageBox.Show(mensaje, "AVISO", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.Yes Then
            Dim deshabilitar As Boolean = True
            ' EndEdit commits the value still being typed so the save includes it, and the capture
            ' column becomes read-only before saving starts.
            dgv_datos.EndEdit()
            dgv_datos.ClearSelection()
            dgv_datos.Columns(col_modificando).ReadOnly = True

            guardo = Codigo_Guardar(dgv_datos, obj_tipo_examen, clave_ciclo_escolar, periodo, clave_materia, clave_grupo, rpe_profesor, captura_calificacion, lab_guardando, modifico, DT_Inscripciones, DT_Faltas, ordinario, calificaciones_promedio_parcial, fecha_entrega_calificaciones, chb_no_acta, tb_no_acta, deshabilitar, fecha_captura_acta, hayCalificaciones, lPonderaciones_Grupos_Anteriores, DS_CalificacionesAlumnos, fecha_aplicacion_examen, no_clases_impartidas)

            If guardo = True Then
                ' After a successful save, rows whose promedio_parcial differs from the value
                ' stored for the same clave_unica turn light green; for example, 7.5 before and 8
                ' after. Rows with no stored value, and the new-row placeholder, are left as they
                ' are. listaValoresPromedioParcialAntes must be set before this loop runs, and the
                ' first entry with a matching ClaveUnica is the one compared.
                For Each renglon As DataGridViewRow In dgv_datos.Rows
                    If Not renglon.IsNewRow Then
                        Dim clave_unica As String = renglon.Cells("clave_unica").Value.ToString()
                        Dim promedio_parcial As String = renglon.Cells("promedio_parcial").Value.ToString()
                        Dim valor_antes As PromedioParcialAntesModificar = listaValoresPromedioParcialAntes.FirstOrDefault(Function(p) p.ClaveUnica = clave_unica)
                        If valor_antes IsNot Nothing AndAlso valor_antes.Calificacion <> promedio_parcial Then
                            renglon.DefaultCellStyle.BackColor = Color.LightGreen
                        End If
                    End If
                Next
            End If

            ' deshabilitar starts as True and is passed to Codigo_Guardar; its value afterwards
            ' chooses between Deshabilita_Controles(1) and (0).
            If deshabilitar = True Then
                Deshabilita_Controles(1)
            Else
                Deshabilita_Controles(0)
            End If
        Else
            ' Answering No keeps the form as it was: the capture cell is reselected, focused and
            ' redrawn, and False is returned.
            dgv_datos.Rows(ren_modificando).Cells(col_modificando).Selected = True
            dgv_datos.Focus()
            dgv_datos.RefreshEdit()
            guardo = False
        End If

        Return guardo
    End Function

    Private Sub Codigo_b_salir(ByVal sender As Object, ByRef salirr As ComunesCalif.Comunes.SALIDA, ByRef modifico As Boolean)
        If modifico = False Then
            If MessageBox.Show("¿ Está seguro que Desea SALIR ?", "AVISO", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.Yes Then
                ' salirr is set to SALIR before Close because the closing check refuses a close
                ' while it is NO_SALIR; a No answer sets it back to NO_SALIR.
                salirr = SALIDA.SALIR
                Me.Close()
            Else
                salirr = SALIDA.NO_SALIR
            End If
        Else
            ' With unsaved changes, the exit prompt appears only while obj_estado_programa is
            ' FASE_MODIFICACION. In any other state the click does nothing and the form stays open.
            If obj_estado_programa = ESTADO_PROGRAMA.FASE_MODIFICACION Then
                If MessageBox.Show("¿ Está seguro que desea SALIR ?" & vbCrLf & vbCrLf & "Recuerde que es necesario GUARDAR los cambios realizados," & vbCrLf & vbCrLf & "Antes de SALIR.", "AVISO", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.Yes Then
                    salirr = SALIDA.SALIR
                    Me.Close()
                Else
                    salirr = SALIDA.NO_SALIR
                End If
            End If
        End If
    End Sub
End Class
