' Builds and drives a grade-capture grid whose editable column is extraordinario. A table named
' Datos is created, and candidate students are added to it one at a time; only those whom the
' kardex search flags through existe_reprobada are kept, along with, in faculty 009, those who
' have a parcial-extraordinario record. Prepara_Columnas_DataGridView then configures the grid's
' columns by the same names. While a grade is typed, the grid event handlers forward to Codigo_
' routines that style the editor, limit input length, normalise ordinario grades and hold the user
' in a cell. ValidarCalificacion checks one cell and leaves the shared invalidar flag set on
' rejection, which the next CellValidating event consumes once. Inserta_Parciales_BD saves one
' grade through a stored procedure on the shared connection sqlconexion.
Imports ComunesCalif.Comunes
Imports System.Data.SqlClient
Imports CapturaCalificaciones.FCalificaciones


Partial Public Class FCapturaCalificaciones_Ext
    Inherits System.Windows.Forms.Form


        ''' <summary>
        ''' Runs the stored procedure Inserta_parciales6 for one student's grade and maps its first
        ''' result cell to INSERCION: 1 gives CORRECTO and -1 gives DAT_DUPLICADOS. errorr is
        ''' written only on the way to FALLO, so a success leaves whatever the caller put in it. It
        ''' opens and closes the shared sqlconexion itself, so the connection must be closed when
        ''' this is called; otherwise Open throws and the call ends in FALLO with that exception's
        ''' text.
        ''' </summary>
        Private Function Inserta_Parciales_BD(ByVal clave_ciclo_escolar As String, ByVal periodo As String, ByVal clave_materia As String, ByVal clave_grupo As String, ByVal obj_tipo_examen As Short, ByVal modifico As String, ByRef errorr As String, ByVal clave_unica As String, ByVal cve_carrera As String, ByVal cve_plan_estudios As String, ByVal generacion As Short, ByVal calificacion As String, ByVal fecha_aplicacion_examen As String, ByVal fecha_entrega_calificaciones As String) As INSERCION


            ' The adapter's select command is the procedure itself, and Fill reads back whatever
            ' row set the procedure returns.
            Dim adap As New SqlDataAdapter("Inserta_parciales6", sqlconexion)
            Dim DTP As DataTable = Nothing
            Dim calificacionstr As String = ""
            Dim si_redondea As Boolean = False

            calificacionstr = calificacion


            Try

                adap.SelectCommand.CommandType = Data.CommandType.StoredProcedure

                ' Parameters carry SQL types while the arguments arrive as strings, which are
                ' converted when the command runs. A clave_unica, clave_materia or
                ' cve_plan_estudios that is not numeric text makes Fill throw, and the Catch turns
                ' that into FALLO.
                adap.SelectCommand.Parameters.Add("@clave_unica", SqlDbType.Int, 7)
                adap.SelectCommand.Parameters("@clave_unica").Value = clave_unica

                adap.SelectCommand.Parameters.Add("@clave_materia", SqlDbType.Int, 5)
                adap.SelectCommand.Parameters("@clave_materia").Value = clave_materia
                adap.SelectCommand.Parameters.Add("@clave_grupo", SqlDbType.Char, 3)
                adap.SelectCommand.Parameters("@clave_grupo").Value = clave_grupo
                adap.SelectCommand.Parameters.Add("@ciclo", SqlDbType.Char, 9)
                adap.SelectCommand.Parameters("@ciclo").Value = clave_ciclo_escolar


                adap.SelectCommand.Parameters.Add("@periodo", SqlDbType.Char, 2)
                adap.SelectCommand.Parameters("@periodo").Value = periodo
                ' The same exam type goes into both @no_parcial and @clave_tipo_examen, and
                ' @faltas, @no_clases and @id_modalidad_sd are always sent as 0.
                adap.SelectCommand.Parameters.Add("@no_parcial", SqlDbType.Int, 1)
                adap.SelectCommand.Parameters("@no_parcial").Value = obj_tipo_examen
                adap.SelectCommand.Parameters.Add("@faltas", SqlDbType.Int, 3)
                adap.SelectCommand.Parameters("@faltas").Value = 0
                ' @calif is declared Char(4); Codigo_CellFormatting caps ordinario input at the
                ' same four characters.
                adap.SelectCommand.Parameters.Add("@calif", SqlDbType.Char, 4)
                adap.SelectCommand.Parameters("@calif").Value = calificacionstr
                adap.SelectCommand.Parameters.Add("@modifico", SqlDbType.VarChar, 50)
                adap.SelectCommand.Parameters("@modifico").Value = modifico
                ' @fecha_modificacion is the client machine's local time at the moment of the
                ' call.
                adap.SelectCommand.Parameters.Add("@fecha_modificacion", SqlDbType.DateTime)
                adap.SelectCommand.Parameters("@fecha_modificacion").Value = Date.Now
                adap.SelectCommand.Parameters.Add("@no_clases", SqlDbType.Int, 3)
                adap.SelectCommand.Parameters("@no_clases").Value = 0
                adap.SelectCommand.Parameters.Add("@clave_tipo_examen", SqlDbType.Int, 2)
                adap.SelectCommand.Parameters("@clave_tipo_examen").Value = obj_tipo_examen
                adap.SelectCommand.Parameters.Add("@id_modalidad_sd", SqlDbType.Int, 1)
                adap.SelectCommand.Parameters("@id_modalidad_sd").Value = 0
                adap.SelectCommand.Parameters.Add("@carrera", SqlDbType.Char, 3)
                adap.SelectCommand.Parameters("@carrera").Value = cve_carrera
                adap.SelectCommand.Parameters.Add("@plan", SqlDbType.Int, 4)
                adap.SelectCommand.Parameters("@plan").Value = cve_plan_estudios
                adap.SelectCommand.Parameters.Add("@generacion", SqlDbType.Int, 4)
                adap.SelectCommand.Parameters("@generacion").Value = generacion

                ' Both dates arrive as text and CType parses them with the current culture. Text
                ' that does not parse throws before the connection is opened, and the result is
                ' FALLO.
                adap.SelectCommand.Parameters.Add("@fecha_aplicacion_examen", SqlDbType.DateTime)
                adap.SelectCommand.Parameters("@fecha_aplicacion_examen").Value = CType(fecha_aplicacion_examen, Date)
                adap.SelectCommand.Parameters.Add("@fecha_entrega_calificaciones", SqlDbType.DateTime)
                adap.SelectCommand.Parameters("@fecha_entrega_calificaciones").Value = CType(fecha_entrega_calificaciones, Date)

                ' Opened explicitly so that the Close below pairs with it; Fill leaves a
                ' connection that was already open still open.
                sqlconexion.Open()
                DTP = New DataTable
                adap.Fill(DTP)
                adap.Dispose()
                sqlconexion.Close()

                ' Only the first column of the first row decides the outcome; any further rows or
                ' columns are ignored.
                If Not DTP Is Nothing Then
                    If DTP.Rows.Count > 0 Then

                        If DTP.Rows(0).Item(0) = 1 Then
                            Return INSERCION.CORRECTO
                        ElseIf DTP.Rows(0).Item(0) = -1 Then
                            Return INSERCION.DAT_DUPLICADOS
                        End If

                    End If

                End If
            Catch ex As Exception
                ' The full exception text, stack trace included, is what the caller receives in
                ' errorr.
                errorr = ex.ToString
            End Try
            ' Also reached after an exception, so a connection left open by a failure inside Try
            ' is closed here.
            If sqlconexion.State = ConnectionState.Open Then
                sqlconexion.Close()
            End If
            adap.Dispose()
            ' Every path that did not return above ends here, including a procedure result other
            ' than 1 or -1, an empty result and a caught exception. A FALLO comes back with the
            ' exception's text, or with this fixed message when there was none.
            If errorr = "" Then errorr = "NO se pudo conectar al SERVIDOR"
            Return INSERCION.FALLO

        End Function
        ''' <summary>
        ''' Builds an empty table named Datos with seven columns, whose names match those that
        ''' Prepara_Columnas_DataGridView configures and Inserta_Renglones_DataTablexCodigo2 fills.
        ''' numero, clave_unica and nombre_alumno refuse DBNull, so a row added without them raises;
        ''' the other four accept it.
        ''' </summary>
        Private Function Crea_Columnas_DataTablexCodigo() As DataTable
            Dim dt As New Data.DataTable("Datos")
            Dim dc As Data.DataColumn = Nothing


            dc = New Data.DataColumn("numero")
            dc.DataType = System.Type.GetType("System.Int16")
            dc.AllowDBNull = False
            dc.ReadOnly = False
            dt.Columns.Add(dc)

            dc = New Data.DataColumn("clave_unica")
            dc.DataType = System.Type.GetType("System.Int64")
            dc.AllowDBNull = False
            dc.ReadOnly = False
            dt.Columns.Add(dc)

            dc = New Data.DataColumn("nombre_alumno")
            dc.DataType = System.Type.GetType("System.String")
            dc.AllowDBNull = False
            dc.ReadOnly = False
            dt.Columns.Add(dc)

            dc = New Data.DataColumn("extraordinario")
            dc.DataType = System.Type.GetType("System.String")
            dc.AllowDBNull = True
            dc.ReadOnly = False
            dt.Columns.Add(dc)

            dc = New Data.DataColumn("cve_carrera")
            dc.DataType = System.Type.GetType("System.String")
            dc.AllowDBNull = True
            dc.ReadOnly = False
            dt.Columns.Add(dc)

            ' cve_plan_estudios and generacion are kept as text;
            ' Inserta_Renglones_DataTablexCodigo2 parses the participant's values with Short.Parse
            ' where it needs numbers.
            dc = New Data.DataColumn("cve_plan_estudios")
            dc.DataType = System.Type.GetType("System.String")
            dc.AllowDBNull = True
            dc.ReadOnly = False
            dt.Columns.Add(dc)

            dc = New Data.DataColumn("generacion")
            dc.DataType = System.Type.GetType("System.String")
            dc.AllowDBNull = True
            dc.ReadOnly = False
            dt.Columns.Add(dc)

            Return dt

        End Function

        ''' <summary>
        ''' Adds a text column at the far left, using nombre as both its header and its Name so that
        ''' later lookups by Columns(nombre) find it. ClearSelection drops any current selection,
        ''' and the grid passed in is changed and returned.
        ''' </summary>
        Private Function Inserta_Columna(ByVal nombre As String, ByVal dgv As DataGridView) As DataGridView
            Dim col As New DataGridViewColumn()

            With col
                .HeaderText = nombre
                .Name = nombre
                .CellTemplate = New DataGridViewTextBoxCell
            End With

            dgv.Columns.Insert(0, col)

            dgv.ClearSelection()
            Return dgv
        End Function
        Private Function Prepara_Columnas_DataGridView(ByVal dgv_datos As DataGridView) As DataGridView

            ' Each call looks the column up by name, so the grid must already hold all seven
            ' columns of Crea_Columnas_DataTablexCodigo; a missing name makes Columns(name) return
            ' Nothing and the call throw. numero goes through the agregada branch, so its
            ' alignment and width arguments are not used.
            dgv_datos = Configura_Columna(dgv_datos, "numero", "Num.", True, True, True, DataGridViewContentAlignment.NotSet, DataGridViewContentAlignment.MiddleCenter, Color.White)
            dgv_datos = Configura_Columna(dgv_datos, "clave_unica", "Clave Única", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.LightGray, 1)
            dgv_datos = Configura_Columna(dgv_datos, "nombre_alumno", "Nombre de Alumno", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleLeft, Color.White)
            ' Extraordinario starts read-only like the rest; the load opens it once the rows are in.
            dgv_datos = Configura_Columna(dgv_datos, "extraordinario", "Extraordinario", True, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.White, 3)
            ' These three keep each row's carrera, plan and generacion while hidden from view;
            ' ancho 3 gives them, like extraordinario, a fixed width of 100.
            dgv_datos = Configura_Columna(dgv_datos, "cve_carrera", "cve_carrera", False, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.White, 3)
            dgv_datos = Configura_Columna(dgv_datos, "cve_plan_estudios", "cve_plan_estudios", False, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.White, 3)
            dgv_datos = Configura_Columna(dgv_datos, "generacion", "generacion", False, True, False, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleCenter, Color.White, 3)


            Return dgv_datos
        End Function
        ''' <summary>
        ''' Applies one column's settings in one of two ways. With agregada True the alignment and
        ''' ancho arguments are ignored: cells are centred and the column sizes to its displayed
        ''' cells. Otherwise both alignments come from the arguments and ancho picks the sizing: 0
        ''' gives Fill, 1 ColumnHeader, 2 DisplayedCells, and any other value a fixed width of 100.
        ''' Both branches make the column unsortable and reset the font to Arial 9 on every call.
        ''' </summary>
        Private Function Configura_Columna(ByVal dvg_datos As DataGridView, ByVal col_nombre As String, ByVal encabezado As String, ByVal visible As Boolean, ByVal solo_lectura As Boolean, ByVal agregada As Boolean, ByVal align_header As DataGridViewContentAlignment, ByVal align_cell As DataGridViewContentAlignment, ByVal col_col As Color, Optional ByVal ancho As Short = 0) As DataGridView

            If agregada = True Then
                dgv_datos.Font = New Font("ARIAL", 9)

                dgv_datos.Columns(col_nombre).SortMode = DataGridViewColumnSortMode.NotSortable
                dgv_datos.Columns(col_nombre).Visible = visible
                dgv_datos.Columns(col_nombre).HeaderText = encabezado
                dgv_datos.Columns(col_nombre).ReadOnly = solo_lectura
                dgv_datos.Columns(col_nombre).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
                dgv_datos.Columns(col_nombre).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            Else
                dgv_datos.Font = New Font("ARIAL", 9)
                dgv_datos.Columns(col_nombre).HeaderCell.Style.Alignment = align_header
                dgv_datos.Columns(col_nombre).DefaultCellStyle.Alignment = align_cell
                dgv_datos.Columns(col_nombre).SortMode = DataGridViewColumnSortMode.NotSortable
                dgv_datos.Columns(col_nombre).Visible = visible
                dgv_datos.Columns(col_nombre).HeaderText = encabezado
                dgv_datos.Columns(col_nombre).ReadOnly = solo_lectura

                ' For example, clave_unica passes 1 and sizes to its header text, while
                ' nombre_alumno omits ancho and so fills the width left over.
                If ancho = 0 Then
                    dgv_datos.Columns(col_nombre).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                ElseIf ancho = 1 Then
                    dgv_datos.Columns(col_nombre).AutoSizeMode = DataGridViewAutoSizeColumnMode.ColumnHeader
                ElseIf ancho = 2 Then
                    dgv_datos.Columns(col_nombre).AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
                Else
                    dgv_datos.Columns(col_nombre).Width = 100
                End If

            End If


            Return dvg_datos

        End Function

        ''' <summary>
        ''' Builds one candidate row for obj_participantes and adds it to DT_gridview only when the
        ''' student qualifies. The saved grade of the current exam type is placed first, faculty 009
        ''' then checks for a parcial-extraordinario record, and the kardex search may then supply
        ''' the extraordinario text. The same table is returned. Because indice_extra is ByRef, the
        ''' caller's count of kept rows carries from one participant to the next.
        ''' </summary>
        Private Function Inserta_Renglones_DataTablexCodigo2(ByVal obj_participantes As DataRow, ByVal DT_gridview As DataTable, ByVal indice As Short, ByVal DS_Datos As DataSet, ByVal obj_tipo_examen As TIPOSEXAMEN_MEDICINA, ByRef existen_calificaciones_extra As Boolean, ByRef no_acta_ext As String, ByRef indice_extra As Short, ByRef existen_calificaciones_parcial_extra As Boolean, ByVal lclave_materia_kardex As ArrayList, ByVal OBJ_COMUNES_CALIF As Comunes, ByVal clavePlanEstudios As Short, ByVal claveCarrera As String, ByVal facultad As String) As DataTable
            Dim datos_renglon As DataRow = Nothing
            Dim existe_reprobada As Boolean = False
            Dim matricula As Short = 0
            Dim calificacion As Double = 0
            Dim num_parcial As Short = 0
            Dim existen_calificaciones_parcial As Boolean = False
            Dim datos_ext_ord As Boolean = False

            'Inserta_Renglones_DataTablexCodigo2 es para parcial y extraordinario
            datos_renglon = DT_gridview.NewRow
            ' Temporary number, replaced by indice_extra when the row is kept.
            datos_renglon(0) = indice + 1

            datos_renglon("clave_unica") = obj_participantes("clave_unica")
            datos_renglon("nombre_alumno") = obj_participantes("alumno")
            datos_renglon("cve_carrera") = obj_participantes("cve_carrera")
            datos_renglon("cve_plan_estudios") = obj_participantes("cve_plan_estudios")
            datos_renglon("generacion") = obj_participantes("generacion")
            ' Fills extraordinario from the saved grade and, when that grade is numeric, sets
            ' calificacion, which is then handed to the kardex search below.
            datos_renglon = Busca_Faltas_Calificaciones_ParcialesxClaveUnica2(DS_Datos.Tables(1), obj_participantes("clave_unica"), datos_renglon, obj_tipo_examen, calificacion, num_parcial, matricula, facultad, clavePlanEstudios, claveCarrera)

            ' The faculty check reads the form's facultad field.
            If Me.facultad = "009" Then
                datos_renglon = Busca_Calificaciones_ParcialExtraOrdinarioxClaveUnica(DS_Datos.Tables(1), obj_participantes("clave_unica"), datos_renglon, obj_tipo_examen, existen_calificaciones_parcial_extra, DS_Datos.Tables(6), calificacion, Me.facultad, datos_ext_ord)
            End If

            Dim calificacion_extra As String = ""

            ' existe_reprobada starts False and only this call can change it;
            ' existen_calificaciones_extra reaches the caller through the same call.
            ' cve_plan_estudios and generacion must hold numeric text within Short range,
            ' otherwise Short.Parse throws out of this method before any row is added.
            calificacion_extra = OBJ_COMUNES_CALIF.Busca_Calif_Kardex_Extra_ClaveUnica(DS_Datos.Tables(3), existen_calificaciones_extra, existe_reprobada, calificacion, num_parcial, Me.facultad, parcialesxmateria, matricula, lclave_materia_kardex, "", obj_participantes("clave_unica"), Short.Parse(obj_participantes("cve_plan_estudios")), obj_participantes("cve_carrera"), Short.Parse(obj_participantes("generacion")))

            ' An empty kardex result leaves the saved grade from table 1 in place; a non-empty one
            ' replaces it.
            If calificacion_extra <> "" Then
                datos_renglon("extraordinario") = calificacion_extra
            End If

            ' A student with neither flag is dropped, and the new row is never added. For example,
            ' participants at indices 0, 1 and 2 where only 0 and 2 qualify, with indice_extra
            ' starting at 0, get numbers 1 and 2, so the numbering has no gaps.
            If existe_reprobada = False And datos_ext_ord = False Then
                datos_renglon = Nothing
            Else

                indice_extra = indice_extra + 1
                datos_renglon(0) = indice_extra

                DT_gridview.Rows.Add(datos_renglon)

            End If
            Return DT_gridview
        End Function

        ''' <summary>
        ''' Puts in the row the grade of this exam type that the student already has saved (table 1
        ''' of the group) and hands it on in calificacion to the kardex search.
        ''' </summary>
        Private Function Busca_Faltas_Calificaciones_ParcialesxClaveUnica2(ByVal DT_Parciales As DataTable, ByVal clave_unica As String, ByVal datos_renglon As DataRow, ByVal obj_tipo_examen As TIPOSEXAMEN_MEDICINA, ByRef calificacion As Double, ByRef num_parcial As Short, ByRef matricula As Short, ByVal facultad As String, ByVal plan As Short, ByVal carrera As String) As DataRow
            ' Every row is scanned without stopping, so when several rows match, the last one's
            ' grade wins. A non-numeric grade such as NP still shows in the row but leaves
            ' calificacion at the value it came in with; DBNull grades are skipped.
            For Each parcial As DataRow In DT_Parciales.Rows
                If CStr(parcial("clave_unica")) = clave_unica AndAlso parcial("clave_tipo_examen") = obj_tipo_examen AndAlso parcial("calificacion") IsNot DBNull.Value Then
                    datos_renglon("extraordinario") = CStr(parcial("calificacion")).Trim
                    If IsNumeric(parcial("calificacion")) Then calificacion = CDbl(parcial("calificacion"))
                End If
            Next
            Return datos_renglon
        End Function

        ''' <summary>
        ''' Faculty 009: a student with a parcial-extraordinario grade (type 11 in table 1 of the
        ''' group) sits the extraordinary as well (datos_ext_ord); the row is returned as it came.
        ''' </summary>
        Private Function Busca_Calificaciones_ParcialExtraOrdinarioxClaveUnica(ByVal DT_Parciales As DataTable, ByVal clave_unica As String, ByVal datos_renglon As DataRow, ByVal obj_tipo_examen As TIPOSEXAMEN_MEDICINA, ByRef existen_calificaciones_parcial_extra As Boolean, ByVal DT_Inscripciones As DataTable, ByVal calificacion As Double, ByVal facultad As String, ByRef datos_ext_ord As Boolean) As DataRow
            ' Any row of this type for the student counts, whatever its grade (even DBNull) and
            ' whatever obj_tipo_examen is. Both flags are only ever set to True.
            ' existen_calificaciones_parcial_extra is passed ByRef from the caller, so once True
            ' it stays True for the students that follow, while datos_ext_ord starts False for
            ' each row.
            For Each parcial As DataRow In DT_Parciales.Rows
                If CStr(parcial("clave_unica")) = clave_unica AndAlso parcial("clave_tipo_examen") = TIPOSEXAMEN_MEDICINA.MEDICINA_EXTRAORDINARIO_PARCIAL_ALUMNO Then
                    existen_calificaciones_parcial_extra = True
                    datos_ext_ord = True
                End If
            Next
            Return datos_renglon
        End Function

        ''' <summary>
        ''' Each grid event handler below only forwards to its Codigo_ routine with the form's
        ''' current state. With iniciar_validacion False, the formatting, end-edit and validating
        ''' routines do nothing.
        ''' </summary>
        Private Sub dgv_datos_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv_datos.CellEndEdit
            Codigo_CellEndEdit(iniciar_validacion, sender, e, modifico, obj_tipo_examen)
        End Sub


        Private Sub dgv_datos_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles dgv_datos.CellFormatting
            Codigo_CellFormatting(iniciar_validacion, sender, e, obj_tipo_examen)
        End Sub

        Private Sub dgv_datos_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgv_datos.EditingControlShowing
            Codigo_EditingControlShowing(iniciar_validacion, sender, e, obj_tipo_examen)
        End Sub

        Private Sub dgv_datos_CellErrorTextChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv_datos.CellErrorTextChanged
            Codigo_CellErrorTextChanged(sender, e)
        End Sub


        ''' <summary>
        ''' invalidar is passed ByRef, so the reset done inside Codigo_CellValidating reaches the
        ''' form field.
        ''' </summary>
        Private Sub dgv_datos_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles dgv_datos.CellValidating
            Codigo_CellValidating(iniciar_validacion, salirr, invalidar, e)
        End Sub

        Private Sub dgv_datos_CellMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgv_datos.CellMouseDown
            Codigo_CellMouseDown(e, ren_modificando)
        End Sub

        ''' <summary>
        ''' The header row reports RowIndex -1, and clamping to 0 keeps ren_modificando a usable row
        ''' index; a click on a header therefore records row 0.
        ''' </summary>
        Private Sub Codigo_CellMouseDown(ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs, ByRef ren_modificando As Short)
            ren_modificando = e.RowIndex
            If ren_modificando < 0 Then
                ren_modificando = 0
            End If
        End Sub

        ''' <summary>
        ''' Consumes the one-shot invalidar flag that ValidarCalificacion sets on a rejected grade.
        ''' While validation is on and salirr is SALIDA.NO, the next cell validation is cancelled,
        ''' which keeps the user in the cell, and the flag is cleared so the attempt after that goes
        ''' through. With any other salirr the flag stays set.
        ''' </summary>
        Private Sub Codigo_CellValidating(ByVal iniciar_validacion As Boolean, ByVal salirr As SALIDA, ByRef invalidar As Boolean, ByRef e As System.Windows.Forms.DataGridViewCellValidatingEventArgs)
            If iniciar_validacion = True Then

                If salirr = SALIDA.NO Then
                    If invalidar = True Then
                        e.Cancel = True
                        invalidar = False

                    End If
                End If
            End If
        End Sub

        Private Sub Codigo_CellErrorTextChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)

        End Sub

        ''' <summary>
        ''' Runs each time an editor opens, whether or not validation has started.
        ''' </summary>
        Private Sub Codigo_EditingControlShowing(ByVal iniciar_validacion As Boolean, ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs, ByVal obj_tipo_examen As TIPOSEXAMEN_MEDICINA)

            ' An OrangeRed background marks a student with unmet administrative obligations. The
            ' cell is made read-only, the edit already open is cancelled once the key that opened it
            ' has been handled (so nothing typed stays) and the grid takes back the focus that its
            ' editor held, and the edit styling below is skipped.
            If dgv_datos.CurrentCell.Style.BackColor = System.Drawing.Color.OrangeRed Then
                MessageBox.Show("Artículo 14. Para tener derecho a calificación o a presentar cualquier tipo de evaluación con excepción de lo señalado en las fracciones VI y VII del Artículo 12, las alumnas y alumnos deberán cumplir con los siguientes requisitos generales:" & ControlChars.NewLine & ControlChars.NewLine & "INCISO V: Estar al corriente en las obligaciones  administrativas que le impongan las disposiciones generales y normativa universitaria.", "Reglamento de evaluación al aprendizaje INSTITUTO MODELO", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                dgv_datos.CurrentCell.ReadOnly = True
                dgv_datos.BeginInvoke(New MethodInvoker(Sub() If dgv_datos.CancelEdit() Then dgv_datos.Focus()))
                Exit Sub
            End If

            Dim txt As DataGridViewTextBoxEditingControl = TryCast(e.Control, DataGridViewTextBoxEditingControl)
            ' e.CellStyle is the editing control's style, so the bold 11-point text on beige shows
            ' only while the cell is being edited. The text is blue for ordinario and ordinario
            ' atrasado and red for every other exam type.
            Dim style As DataGridViewCellStyle = e.CellStyle

            If obj_tipo_examen = TIPOSEXAMEN_MEDICINA.ORDINARIO OrElse obj_tipo_examen = TIPOSEXAMEN_MEDICINA.ORDINARIOATRASADO Then
                With style
                    .Font = New Font(style.Font.FontFamily, 11, FontStyle.Bold)
                    .BackColor = Color.Beige
                    .ForeColor = Color.Blue

                End With
            Else
                With style
                    .Font = New Font(style.Font.FontFamily, 11, FontStyle.Bold)
                    .BackColor = Color.Beige
                    .ForeColor = Color.Red

                End With

            End If


        End Sub

        ''' <summary>
        ''' With validation on and an ordinario or ordinario atrasado exam, the column being
        ''' formatted accepts at most four typed characters, enough for a grade such as 10.0. The
        ''' limit is set again on every formatting event, and this routine sets none for other exam
        ''' types.
        ''' </summary>
        Private Sub Codigo_CellFormatting(ByVal iniciar_validacion As Boolean, ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs, ByVal obj_tipo_examen As TIPOSEXAMEN_MEDICINA)
            If iniciar_validacion = True Then
                Dim dgvw As DataGridView = TryCast(sender, DataGridView)
                Dim ctb As DataGridViewTextBoxColumn = TryCast(dgvw.Columns(e.ColumnIndex), DataGridViewTextBoxColumn)


                If obj_tipo_examen = TIPOSEXAMEN_MEDICINA.ORDINARIO OrElse obj_tipo_examen = TIPOSEXAMEN_MEDICINA.ORDINARIOATRASADO Then
                    ctb.MaxInputLength = 4
                End If

            End If

        End Sub

        ''' <summary>
        ''' After an edit, normalises a non-empty grade of the ordinario types through
        ''' Formatear_Calificacion_WEB. A result of "-1" means the text was not accepted, and the
        ''' cell is emptied; any other result replaces the typed text and turns it black.
        ''' RefreshEdit shows the new value in the current cell. Empty, Nothing and DBNull values
        ''' are left as they are.
        ''' </summary>
        Private Sub Codigo_CellEndEdit(ByVal iniciar_validacion As Boolean, ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef modifico As Boolean, ByVal obj_tipo_examen As TIPOSEXAMEN_MEDICINA)
            If iniciar_validacion = True Then


                Dim dgvw As DataGridView = TryCast(sender, DataGridView)

                ' The DBNull and Nothing checks come first, and AndAlso stops on them, so the
                ' string comparison and CStr below only ever see a real value.
                If dgvw.Rows(e.RowIndex).Cells(e.ColumnIndex).Value IsNot DBNull.Value AndAlso dgvw.Rows(e.RowIndex).Cells(e.ColumnIndex).Value Is Nothing = False Then
                    If dgvw.Rows(e.RowIndex).Cells(e.ColumnIndex).Value <> "" AndAlso CStr(dgvw.Rows(e.RowIndex).Cells(e.ColumnIndex).Value).Length > 0 Then
                        If obj_tipo_examen = TIPOSEXAMEN_MEDICINA.ORDINARIO OrElse obj_tipo_examen = TIPOSEXAMEN_MEDICINA.ORDINARIOATRASADO Then


                            ' The fourth argument is True only when the exam type equals
                            ' TIPOSEXAMEN.ORDINARIO; facultad here is the form's field.
                            Dim dato_formateado_Secr As String = OBJ_COMUNES_CALIF.Formatear_Calificacion_WEB(CStr(dgvw.Rows(e.RowIndex).Cells(e.ColumnIndex).Value), facultad, Me.obj_tipo_examen, IIf(Me.obj_tipo_examen = TIPOSEXAMEN.ORDINARIO, True, False), True)

                            If Not dato_formateado_Secr = "-1" Then

                                dgvw.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = dato_formateado_Secr

                                dgvw.Rows(e.RowIndex).Cells(e.ColumnIndex).Style.ForeColor = System.Drawing.Color.Black
                                dgvw.RefreshEdit()

                            Else
                                dgvw.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = ""

                                dgvw.RefreshEdit()

                            End If
                        End If

                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Checks the grade in cell (ren_modificando, col_modificando) by validation kind and
        ''' returns CORRECTO or INCORRECTO. In each known kind, EndEdit runs first so the value read
        ''' is the committed text. Every rejection except an unknown kind sets invalidar, which
        ''' Codigo_CellValidating turns into one cancelled validation. Empty, Nothing and DBNull
        ''' values pass in every known kind.
        ''' </summary>
        Private Function ValidarCalificacion(ByRef dgv_datos As DataGridView, ByVal obj_tipo_validacion As TIPO_VALIDACION, ByVal col_modificando As Short, ByVal ren_modificando As Short) As RET_VAL

            Dim val_aprobada As Double = 0

            If obj_tipo_validacion = TIPO_VALIDACION.PARCIAL_SECRETARIO Then
                dgv_datos.EndEdit()


                If dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value IsNot DBNull.Value AndAlso dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value Is Nothing = False Then
                    If dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value <> "" Then

                        Try
                            ' SD and NP are accepted in any letter case and with surrounding
                            ' spaces. Any other text goes through a Double conversion, which
                            ' throws for non-numeric text and lands in the Catch.
                            If CStr(dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value).ToUpper.Trim = "SD" OrElse CStr(dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value).ToUpper.Trim = "NP" Then
                                Return RET_VAL.CORRECTO
                            Else
                                val_aprobada = dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value

                                ' What Validar_Calificacion_Numerica accepts is decided by
                                ' OBJ_COMUNES_CALIF; a False here shows a message, unlike the
                                ' range check below.
                                If Not OBJ_COMUNES_CALIF.Validar_Calificacion_Numerica(val_aprobada) Then
                                    invalidar = True
                                    MessageBox.Show("Caracter NO Permitido", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Return RET_VAL.INCORRECTO
                                End If
                            End If

                        Catch Ex As Exception
                            invalidar = True
                            MessageBox.Show("Solamente se Permiten Números", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Return RET_VAL.INCORRECTO
                        End Try

                        ' Any value above 10 that gets this far, such as 11, is turned away
                        ' without a message, while 10 is accepted.
                        If dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value > 10 Then
                            invalidar = True
                            Return RET_VAL.INCORRECTO
                        End If
                    Else
                        Return RET_VAL.CORRECTO
                    End If
                End If

            ElseIf obj_tipo_validacion = TIPO_VALIDACION.ORDINARIO_SECRETARIO Then
                dgv_datos.EndEdit()
                If dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value IsNot DBNull.Value AndAlso dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value Is Nothing = False Then
                    If dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value <> "" Then
                        ' Only the exact uppercase text AC or NA passes, with no trimming, unlike
                        ' SD and NP above. Any other non-empty value is rejected without a
                        ' message.
                        If dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value = "AC" OrElse dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value = "NA" Then
                            Return RET_VAL.CORRECTO
                        Else
                            invalidar = True
                            Return RET_VAL.INCORRECTO
                        End If
                    End If
                End If

            ElseIf obj_tipo_validacion = TIPO_VALIDACION.EXTRAORDINARIO Then
                dgv_datos.EndEdit()
                If dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value IsNot DBNull.Value AndAlso dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value Is Nothing = False Then
                    If dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value <> "" Then
                        Try
                            ' CInt rounds a fractional value to the nearest whole number, halves
                            ' to even, before the check: 7.5 becomes 8 and 8.5 also becomes 8.
                            ' This branch has no upper limit of 10.
                            val_aprobada = CInt(dgv_datos.Rows(ren_modificando).Cells(col_modificando).Value)

                            If Not OBJ_COMUNES_CALIF.Validar_Calificacion_Numerica(val_aprobada) Then
                                invalidar = True
                                MessageBox.Show("Caracter NO Permitido", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Return RET_VAL.INCORRECTO
                            End If
                        Catch Ex As Exception
                            invalidar = True
                            MessageBox.Show("Solamente se Permiten Números", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Return RET_VAL.INCORRECTO
                        End Try
                    End If
                End If
            Else
                ' An unknown validation kind shows a message and fails but leaves invalidar as it
                ' was, so CellValidating does not cancel because of it.
                MessageBox.Show("validacion no válida", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return RET_VAL.INCORRECTO
            End If

            Return RET_VAL.CORRECTO

        End Function




    End Class
