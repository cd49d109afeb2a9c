''' <summary>
''' Keys and clicks as a person gives them. Each message is handed on as the message loop does:
''' first to PreProcessMessage (the form's ProcessCmdKey, then the dialog keys) and, unless taken
''' there, to the control with the focus (the grid, or its cell's open editor); with none focused
''' the key is lost.
''' </summary>
Module Teclado

    ''' <summary>True when PreProcessMessage took the message.</summary>
    Private Function Entregar(ByVal c As Control, ByVal mensaje As Integer, ByVal w As Integer, Optional ByVal l As Integer = 0) As Boolean
        Dim m As Message = Message.Create(c.Handle, mensaje, New IntPtr(w), New IntPtr(l))
        If c.PreProcessMessage(m) Then Return True
        c.WindowTarget.OnMessage(m)
        Return False
    End Function

    ''' <summary>The control inside c that has the focus, or Nothing.</summary>
    Private Function Foco(ByVal c As Control) As Control
        If c.Focused Then Return c
        For Each hijo As Control In c.Controls
            Dim enfocado As Control = Foco(hijo)
            If enfocado IsNot Nothing Then Return enfocado
        Next
        Return Nothing
    End Function

    ''' <summary>Types the text on the grid's screen, where the focus is; vbCr is Enter.</summary>
    Public Sub Teclear(ByVal dgv As DataGridView, ByVal texto As String)
        For Each c As Char In texto
            Pulsar(dgv, If(c = ControlChars.Cr, Keys.Enter, If(c = "."c, Keys.OemPeriod, CType(AscW(Char.ToUpper(c)), Keys))), c)
        Next
    End Sub

    ''' <summary>A key (WM_KEYDOWN); unless it was taken, its character (WM_CHAR) follows to where the focus is then.</summary>
    Public Sub Pulsar(ByVal dgv As DataGridView, ByVal tecla As Keys, Optional ByVal caracter As Char = ControlChars.Cr)
        Dim enfocado As Control = Foco(dgv.FindForm())
        If enfocado IsNot Nothing AndAlso Not Entregar(enfocado, &H100, tecla) AndAlso caracter <> ControlChars.Cr Then
            enfocado = Foco(dgv.FindForm())
            If enfocado IsNot Nothing Then Entregar(enfocado, &H102, AscW(caracter))
        End If
        Application.DoEvents()
    End Sub

    ''' <summary>A click (WM_LBUTTONDOWN, WM_LBUTTONUP) in the middle of the student's cell in the column.</summary>
    Public Sub Clic(ByVal dgv As DataGridView, ByVal renglon As Integer, ByVal columna As String)
        Dim r As Rectangle = dgv.GetCellDisplayRectangle(dgv.Columns(columna).Index, renglon, False)
        Dim punto As Integer = (r.Top + r.Height \ 2) << 16 Or (r.Left + r.Width \ 2)
        Entregar(dgv, &H201, 1, punto)
        Entregar(dgv, &H202, 0, punto)
        Application.DoEvents()
    End Sub

    ''' <summary>A click on a check box.</summary>
    Public Sub Clic(ByVal boton As Control)
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(boton, New Object() {EventArgs.Empty})
    End Sub

End Module
