Namespace My

    ' The setting of the e-file service (the rest are in Settings.Designer.vb).
    Partial Friend NotInheritable Class MySettings

        'The vendor's e-file web service (accounts, sign-in, submitted forms, payer lists).
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:8744/")>
        Public ReadOnly Property EfileServiceAddress() As String
            Get
                Return CType(Me("EfileServiceAddress"), String)
            End Get
        End Property
    End Class
End Namespace
