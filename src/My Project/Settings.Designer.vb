Option Strict On
Option Explicit On

Namespace My

    ''' <summary>
    ''' Application settings of the extension. DetailConnectionString is read from the program's
    ''' configuration (connectionStrings, name extSolreNex.My.MySettings.DetailConnectionString), with
    ''' the default value below when the configuration has none.
    ''' </summary>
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
         Global.System.Configuration.DefaultSettingValueAttribute("Data Source=Detail.sdf;Server=127.0.0.1;Port=3306;User ID=solrenex;Password=solrenex")> _
        Public ReadOnly Property DetailConnectionString() As String
            Get
                Return CType(Me("DetailConnectionString"), String)
            End Get
        End Property
    End Class
End Namespace
