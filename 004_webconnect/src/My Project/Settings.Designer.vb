Option Strict On
Option Explicit On

Namespace My
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        'Address of the content site; model, image, document and price list paths are added to it.
        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:5080/site/")> _
        Public ReadOnly Property SiteAddress() As String
            Get
                Return CType(Me("SiteAddress"), String)
            End Get
        End Property

        'Address that IsConnectionAvailable reaches to tell whether the network is up.
        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:5080/site/")> _
        Public ReadOnly Property ConnectionCheckAddress() As String
            Get
                Return CType(Me("ConnectionCheckAddress"), String)
            End Get
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.webconnect.My.MySettings
            Get
                Return Global.webconnect.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
