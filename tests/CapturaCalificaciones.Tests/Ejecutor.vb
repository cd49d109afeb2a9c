''' <summary>
''' Runs every test on the one UI thread, one after another: each Public Sub without parameters
''' of a Module whose name ends in "Tests". Ends with the line "N passed, N failed".
''' </summary>
Module Ejecutor

    Function Main(ByVal args As String()) As Integer
        Application.EnableVisualStyles()
        Global.CapturaCalificaciones.My.MySettings.Default.ChangeConnectionString = Cadena
        Dim pasaron As Integer = 0
        Dim fallaron As Integer = 0
        Dim modulos = Assembly.GetExecutingAssembly().GetTypes() _
            .Where(Function(t) t.Name.EndsWith("Tests")) _
            .OrderBy(Function(t) t.Name)
        For Each modulo In modulos
            For Each prueba In modulo.GetMethods(BindingFlags.Public Or BindingFlags.Static) _
                    .Where(Function(m) m.ReturnType Is GetType(Void) AndAlso m.GetParameters().Length = 0) _
                    .OrderBy(Function(m) m.MetadataToken)
                Dim nombre As String = modulo.Name & "." & prueba.Name
                If args.Length > 0 AndAlso Not nombre.Contains(args(0)) Then Continue For
                Try
                    prueba.Invoke(Nothing, Nothing)
                    pasaron += 1
                    Console.WriteLine("ok     " & nombre)
                Catch ex As TargetInvocationException
                    fallaron += 1
                    Console.WriteLine("FALLA  " & nombre & ": " & ex.InnerException.ToString())
                Finally
                    Respuestas.CerrarFormas()
                End Try
            Next
        Next
        Console.WriteLine(pasaron & " passed, " & fallaron & " failed")
        Return If(fallaron = 0, 0, 1)
    End Function

End Module
