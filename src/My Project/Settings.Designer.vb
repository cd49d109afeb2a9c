Option Strict On
Option Explicit On

Namespace My

    ''' <summary>The project's settings: the connection string to the school's database.</summary>
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.ConnectionString), _
         Global.System.Configuration.DefaultSettingValueAttribute("Data Source=127.0.0.1,1433;Initial Catalog=Calificaciones;User ID=captura;Password=captura")> _
        Public ReadOnly Property conexion() As String
            Get
                Return CType(Me("conexion"), String)
            End Get
        End Property

        ''' <summary>Replaces conexion for the rest of the run with the string the grades system hands in.</summary>
        Public WriteOnly Property ChangeConnectionString() As String
            Set(ByVal value As String)
                Me("conexion") = value
            End Set
        End Property

    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
        Friend ReadOnly Property Settings() As Global.CapturaCalificaciones.My.MySettings
            Get
                Return Global.CapturaCalificaciones.My.MySettings.Default
            End Get
        End Property

    End Module

End Namespace
