''' <summary>
''' Does the grades system's part: opens the screen of CapturaCalificaciones named on the command
''' line with the constructor arguments that follow it, runs it, and prints its answer.
''' Example: Ejemplo.exe FCorregir 2
''' </summary>
Module Programa

    ''' <summary>The method each dialog is run through, and whose answer is printed.</summary>
    Private ReadOnly dialogos As String() = {"Mostrar_Dlg_FCorregir", "Mostrar_Dlg_FPreguntar", "Carga_Dialogo"}

    Function Main(ByVal args As String()) As Integer
        If args.Length = 0 Then
            Console.WriteLine("uso: Ejemplo.exe PANTALLA [argumentos del constructor...]")
            Return 2
        End If
        Application.EnableVisualStyles()
        Dim biblioteca As Assembly = GetType(CapturaCalificaciones.FCorregir).Assembly
        Dim tipo As Type = biblioteca.GetType("CapturaCalificaciones." & args(0))
        If tipo Is Nothing Then
            Console.WriteLine("no existe la pantalla " & args(0))
            Return 2
        End If
        Dim valores As String() = args.Skip(1).ToArray()
        Dim constructor As ConstructorInfo = tipo.GetConstructors().FirstOrDefault( _
            Function(c) valores.Length <= c.GetParameters().Length AndAlso _
                        c.GetParameters().Skip(valores.Length).All(Function(p) p.IsOptional))
        If constructor Is Nothing Then
            Console.WriteLine(args(0) & " no tiene un constructor de " & valores.Length & " argumentos")
            Return 2
        End If
        Dim parametros As ParameterInfo() = constructor.GetParameters()
        Dim argumentos(parametros.Length - 1) As Object
        For i As Integer = 0 To parametros.Length - 1
            argumentos(i) = If(i < valores.Length, Convertir(valores(i), parametros(i).ParameterType), parametros(i).DefaultValue)
        Next
        Dim pantalla As Form = CType(constructor.Invoke(argumentos), Form)

        Dim dialogo As MethodInfo = dialogos.Select(Function(n) tipo.GetMethod(n)).FirstOrDefault(Function(m) m IsNot Nothing)
        If dialogo IsNot Nothing Then
            ' Each parameter (a ByRef Boolean for FClasesImpartidas) gets its type's empty value.
            Dim valores_dialogo As Object() = dialogo.GetParameters().Select(Function(p) Activator.CreateInstance(If(p.ParameterType.GetElementType(), p.ParameterType))).ToArray()
            Console.WriteLine("respuesta: " & Convert.ToString(dialogo.Invoke(pantalla, valores_dialogo)))
        Else
            Console.WriteLine("respuesta: " & pantalla.ShowDialog().ToString())
        End If
        Return 0
    End Function

    ''' <summary>A command-line word as the constructor's parameter type; a list is comma-separated.</summary>
    Private Function Convertir(ByVal valor As String, ByVal tipo As Type) As Object
        If tipo Is GetType(ArrayList) Then Return New ArrayList(valor.Split({","c}, StringSplitOptions.RemoveEmptyEntries))
        If tipo Is GetType(DataSet) Then Return Nothing
        If tipo.IsEnum Then Return [Enum].ToObject(tipo, CInt(valor))
        Return Convert.ChangeType(valor, tipo)
    End Function

End Module
