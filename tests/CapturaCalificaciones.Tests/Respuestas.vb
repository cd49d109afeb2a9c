''' <summary>
''' Answers the message boxes and dialogs that the code under test opens: a WinForms timer on the
''' UI thread finds the open form that the test did not open itself and gives it its answer.
''' </summary>
Module Respuestas

    Private pendientes As New Queue(Of Action(Of Form))
    Private vistos As New List(Of String)
    Private respondidas As New List(Of Form)
    Private WithEvents reloj As New Timer() With {.Interval = 100}
    Private ignorar As Form

    ''' <summary>Text of every message box answered so far, in order.</summary>
    Public ReadOnly Property Mensajes() As List(Of String)
        Get
            Return vistos
        End Get
    End Property

    ''' <summary>The next message box (or dialog) that opens gets this DialogResult.</summary>
    Sub Responder(ByVal respuesta As DialogResult, Optional ByVal fuera_de As Form = Nothing)
        Hacer(Sub(f)
                  f.DialogResult = respuesta
                  f.Close()
              End Sub, fuera_de)
    End Sub

    ''' <summary>The next form that opens, other than fuera_de, is handed to accion.</summary>
    Sub Hacer(ByVal accion As Action(Of Form), Optional ByVal fuera_de As Form = Nothing)
        ignorar = fuera_de
        pendientes.Enqueue(accion)
        reloj.Start()
    End Sub

    Private Sub reloj_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles reloj.Tick
        If pendientes.Count = 0 Then
            reloj.Stop()
            Return
        End If
        For Each f As Form In Application.OpenForms.Cast(Of Form)().Reverse().ToArray()
            If f.Visible AndAlso f IsNot ignorar Then
                vistos.Add(TextoDe(f))
                respondidas.Add(f)
                Dim accion As Action(Of Form) = pendientes.Dequeue()
                ' Run after this tick returns, so a box that the action opens gets its answer too.
                f.BeginInvoke(New MethodInvoker(Sub() accion(f)))
                Return
            End If
        Next
    End Sub

    Private Function TextoDe(ByVal f As Control) As String
        Dim texto As String = f.Text
        ' Mono's message box draws its text itself instead of holding it in a label.
        Dim campo = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        If campo IsNot Nothing Then texto &= " " & Convert.ToString(campo.GetValue(f))
        For Each c As Control In f.Controls
            texto &= " " & TextoDe(c)
        Next
        Return texto
    End Function

    ''' <summary>
    ''' Forgets pending answers and disposes, here on the UI thread, the dialogs answered and what a
    ''' test left open: a closed dialog left to the finalizer thread can crash libgdiplus.
    ''' </summary>
    Sub CerrarFormas()
        pendientes.Clear()
        reloj.Stop()
        For Each f As Form In respondidas.Concat(Application.OpenForms.Cast(Of Form)()).ToArray()
            f.Dispose()
        Next
        respondidas.Clear()
    End Sub

End Module
