Namespace My
    ''' <summary>The proxy's address: applicationSettings/wsDeliverMessage.My.MySettings in the program's .config.</summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Public Shared ReadOnly Property [Default] As MySettings = CType(Synchronized(New MySettings()), MySettings)

        <Global.System.Configuration.ApplicationScopedSetting(),
         Global.System.Configuration.SpecialSetting(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValue("https://delivermessage.solberix.com/DeliverMessage.asmx")>
        Public ReadOnly Property wsDeliverMessage_DeliverMessage As String
            Get
                Return CStr(Me("wsDeliverMessage_DeliverMessage"))
            End Get
        End Property
    End Class
End Namespace
