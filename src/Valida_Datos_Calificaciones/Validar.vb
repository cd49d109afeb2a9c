Namespace Global.Valida_Datos_Calificaciones

    ''' <summary>Grade validator that the capture screens create when they start.</summary>
    Public Class Validar
    End Class

End Namespace
