''' <summary>Values shared by the capture screens that have no copy of their own.</summary>
Module Generales

    Public Enum RET_VAL As Integer
        INCORRECTO = 0
        CORRECTO = 1
        CONDICION = 2
        CORRECTO_LETRA = 3
    End Enum

    Public Enum AREAS As Integer
        OTRA = -1
        DUI = 4
        SS = 5
    End Enum

End Module
