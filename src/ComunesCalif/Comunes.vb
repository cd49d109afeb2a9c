Namespace Global.ComunesCalif

    ''' <summary>
    ''' Shared catalogue of the grades system: the exam types, exit states, validation kinds and
    ''' weighting cases that the capture screens exchange, and the rules they share.
    ''' Members that stand under several names carry the same value.
    ''' </summary>
    Partial Public Class Comunes

        ''' <summary>
        ''' Members are aliases, not distinct codes: ORDINARIO, P1, PARCIAL_1 and
        ''' Primer_Examen_Parcial are all 1. Comparisons and Select Case cannot tell them apart, and
        ''' ToString of such a value may return any of its names.
        ''' </summary>
        Public Enum TIPOSEXAMEN_MEDICINA As Integer
            NO_DEFINIDO = 0
            Inicio_Sin_Caso_TiposExamen_Medicina = 0
            PARCIAL_1 = 1
            PARCIAL_2 = 2
            PARCIAL_3 = 3
            PARCIAL_4 = 4
            PARCIAL_5 = 5
            PARCIAL_6 = 6
            P1 = 1
            P2 = 2
            P3 = 3
            P4 = 4
            P5 = 5
            P6 = 6
            Primer_Examen_Parcial = 1
            ORD = 1
            ORDINARIO = 1
            ORDINARIO_PONDERADO = 1
            EO_ORD = 1
            MEDICINA_ORDINARIO = 1
            ORDINARIOATRASADO = 12
            REG = 2
            VOL = 3
            PE = 4
            SERV = 5
            SEMI = 5
            ''' <summary>
            ''' The value 9 is what b_CambiarPonderacion_Click reads as averaging the partials
            ''' again. Values of 9 and up in clave_tipo_examen are what the search of partial rows
            ''' takes as saved ordinary grades.
            ''' </summary>
            PROM_PARCIAL = 9
            ID_PARCIAL = 9
            PROMEDIO_PARCIAL = 9
            EO_PAR = 9
            RESPUESTAS_INDIVIDUALES = 9
            Especial = 9
            ''' <summary>
            ''' The value 10 is the dialog option that reopens the ordinary column for capture in
            ''' b_CambiarPonderacion_Click.
            ''' </summary>
            PARC_ORD = 10
            PARCIAL_ORDINARIO = 10
            PROMEDIO_PARCIAL_REDONDEO = 10
            Examen_Ordinario = 10
            EXTRAORDINARIO = 10
            Titulo = 10
            A_OPiO = 10
            Examen_Ordinario_Publicado = 13
            MEDICINA_EXTRAORDINARIO = 2
            MEDICINA_TITULO = 3
            MEDICINA_EXTRAORDINARIO_PARCIAL_ALUMNO = 11
            Servicio_Social = 14
            EXTRAORDINARIO2 = 14
            TITULO_SUFICIENCIA = 15
        End Enum

        ''' <summary>
        ''' Zero means staying or undecided, and 1 means leaving for any reason. So after
        ''' Cargar_Datos sets Si when there is no data, the value alone does not say whether the
        ''' cause was an error, missing data or a normal finish.
        ''' </summary>
        Public Enum SALIDA As Integer
            NO = 0
            NO_DEFINIDO = 0
            NO_SALIR = 0
            CANCELADO = 0
            S_DECIDIENDO = 0
            SI = 1
            SALIR = 1
            S_FINALIZO_GUARDADO = 1
            SIN_DATOS = 1
            CerrarForma = 1
            [ERROR] = 1
            ERRORINESPERADO = 1
            SALIR_ERROR = 1
            salir_Captura_Ponderacion = 1
            No_preguntarCerrar = 2
            PREGUNTAR = 2
            S_PREGUNTANDO = 2
            Ciclo_Reinicio = 3
            Reconstruir = 3
        End Enum

        ''' <summary>
        ''' Codigo_ProcessCmdKey stores FALTAS_NO_CLASES (3) for an absence column and CALIFICACION
        ''' (1) for any other column.
        ''' </summary>
        Public Enum TIPO_VALIDACION As Integer
            ValidarCampoVacioNumerico10 = 1
            PARCIAL_SECRETARIO = 1
            CALIFICACION = 1
            PARCIALES = 1
            ES_CUALQUIERA = 1
            ValidarCampoVacioEnfermeria = 2
            ORDINARIO_SECRETARIO = 2
            ES_USAC = 2
            ValidarSoloNumeros = 3
            EXTRAORDINARIO = 3
            FALTAS = 3
            FALTAS_NO_CLASES = 3
            ES_EXAMENES = 3
        End Enum

        ''' <summary>Positions of the tables in the DataSet that Consulta_Capturas_BD returns.</summary>
        Public Enum TABLAS As Integer
            CALIFICACIONES = 0
            FECHAS_P = 1
            FECHAS_P1 = 1
            FECHAS_REQ = 3
            FECHAS_ORDINARIO = 3
            FECHAS_ORD = 11
            FECHAS_P11 = 11
        End Enum

        Public Enum HAY_PARCIALES As Integer
            NO_HAY = 0
            SI_HAY = 1
        End Enum

        ''' <summary>
        ''' No member has the value 4, so a stored 4 converts to an unnamed value that matches no
        ''' case.
        ''' </summary>
        Public Enum CASOS_PONDERACION As Integer
            NINGUNO = 0
            Sin_caso = 0
            USAR_PONDERACION_SIMPLE_PARCIALES = 1
            CAPTURA_PROMEDIO_PARCIAL = 2
            Ponderacion_Medicina = 2
            CAPTURA_EXAMEN_ORDINARIO = 3
            PROMEDIO_PARCIALES = 5
            RESPUESTA_INDIVIDUAL = 6
            RESPUESTA_INDIVIDUAL_REDONDEO = 7
            CP_OPTATIVA = 8
            Calculo_Prom_Parcial = 9
            PARCIALES_CAPTURAN_OTRO_PROFESOR = 10
        End Enum

        ''' <summary>
        ''' Only LEGAL is 0; every other state except Correccion_Calificaciones shares 1.
        ''' </summary>
        Public Enum ESTADO_PROGRAMA As Integer
            LEGAL = 0
            NORMAL = 1
            NINGUNO = 1
            CAPTURA = 1
            FASE_MODIFICACION = 1
            Sin_caso = 1
            Correccion_Calificaciones = 2
        End Enum

        ''' <summary>
        ''' Each value equals the number of weightings it names.
        ''' </summary>
        Public Enum TIPO_PONDERACION As Integer
            DOS_PONDERACIONES = 2
            TRES_PONDERACIONES = 3
        End Enum

        ''' <summary>
        ''' Neither member is 0, so a variable never assigned, which holds 0, reads as neither
        ''' inserted nor not inserted.
        ''' </summary>
        Public Enum INSERTO_PONDERACION As Integer
            SI_INSERTO = 1
            SE_INSERTO_PONDERACION = 1
            NO_INSERTO = 2
        End Enum

        ''' <summary>
        ''' Duplicated data is reported with the same value as a general error, and a lost
        ''' connection with the same value as a failure.
        ''' </summary>
        Public Enum INSERCION As Integer
            TODO_BIEN = 1
            CORRECTO = 1
            [ERROR] = 2
            DAT_DUPLICADOS = 2
            NO_CONEXION = 3
            FALLO = 3
        End Enum

        Public Enum COMBO As Integer
            NINGUNO = 0
        End Enum

        Public Enum TEXTO As Integer
            VACIO = 0
        End Enum

        ''' <summary>
        ''' No member is 0, so the default value of a variable of this type matches neither case.
        ''' </summary>
        Public Enum CASOS_MEDICINA As Integer
            TOMANDO_PARCIALES = 1
            TM_No_cero = 2
        End Enum

        ''' <summary>A correction of one student's grade (Cybefen's correction list).</summary>
        Public Class CORRECIONES
            ''' <summary>
            ''' Fields are Object so they can hold DBNull or whatever type the source row carried,
            ''' with no conversion.
            ''' </summary>
            Public clave_unica As Object
            Public calificacion As Object
            Public reg_adm As Object

            ''' <summary>
            ''' Arguments are stored exactly as given, with no check or conversion.
            ''' </summary>
            Public Sub New(ByVal clave_unica As Object, ByVal calificacion As Object, ByVal reg_adm As Object)
                Me.clave_unica = clave_unica
                Me.calificacion = calificacion
                Me.reg_adm = reg_adm
            End Sub
        End Class

    End Class

End Namespace
