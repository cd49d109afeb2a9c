''' <summary>Types of the weighted (medicine) capture.</summary>
Module Captura_Calificaciones_MEDICINA

    Public Enum TIPOCALIFACION As Integer
        NUMERICA = 0
        LETRA = 1
    End Enum

End Module
