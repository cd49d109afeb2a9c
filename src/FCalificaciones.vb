''' <summary>Exam types of the grades system's capture menu.</summary>
Public Class FCalificaciones

    Public Enum TIPOSEXAMEN As Integer
        ORDINARIO = 1
    End Enum

End Class
