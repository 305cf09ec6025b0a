Namespace My

    ''' <summary>
    ''' Connection settings of RENROVAN000, read from ELREVO.Importador.exe.config; the values below
    ''' are used when the file does not set them.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Public Shared ReadOnly Property [Default] As MySettings = CType(Synchronized(New MySettings()), MySettings)

        <Global.System.Configuration.ApplicationScopedSetting(), Global.System.Configuration.DefaultSettingValue("127.0.0.1,14330")>
        Public ReadOnly Property SERVER As String
            Get
                Return CType(Me("SERVER"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSetting(), Global.System.Configuration.DefaultSettingValue("sube")>
        Public ReadOnly Property USER As String
            Get
                Return CType(Me("USER"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSetting(), Global.System.Configuration.DefaultSettingValue("sube")>
        Public ReadOnly Property PASSWORD As String
            Get
                Return CType(Me("PASSWORD"), String)
            End Get
        End Property

    End Class

    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings As Global.ELREVO.Importador.My.MySettings
            Get
                Return Global.ELREVO.Importador.My.MySettings.Default
            End Get
        End Property

    End Module

End Namespace
