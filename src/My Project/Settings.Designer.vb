Namespace My

    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property Com() As Integer
            Get
                Return CType(Me("Com"), Integer)
            End Get
            Set
                Me("Com") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("COM1")>
        Public Property Port() As String
            Get
                Return CType(Me("Port"), String)
            End Get
            Set
                Me("Port") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property Sprache() As Integer
            Get
                Return CType(Me("Sprache"), Integer)
            End Get
            Set
                Me("Sprache") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property Logo() As String
            Get
                Return CType(Me("Logo"), String)
            End Get
            Set
                Me("Logo") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("Example Tools GmbH & Co. KG")>
        Public Property Kopf1() As String
            Get
                Return CType(Me("Kopf1"), String)
            End Get
            Set
                Me("Kopf1") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("Musterstraße 1")>
        Public Property Kopf2() As String
            Get
                Return CType(Me("Kopf2"), String)
            End Get
            Set
                Me("Kopf2") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("12345 Musterstadt, Deutschland")>
        Public Property Kopf3() As String
            Get
                Return CType(Me("Kopf3"), String)
            End Get
            Set
                Me("Kopf3") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("www.tools.example, info@tools.example")>
        Public Property Kopf4() As String
            Get
                Return CType(Me("Kopf4"), String)
            End Get
            Set
                Me("Kopf4") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("Tel.: +49 00000 / 000-0")>
        Public Property Kopf5() As String
            Get
                Return CType(Me("Kopf5"), String)
            End Get
            Set
                Me("Kopf5") = Value
            End Set
        End Property
    End Class
End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.WindowsApplication1.My.MySettings
            Get
                Return Global.WindowsApplication1.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
