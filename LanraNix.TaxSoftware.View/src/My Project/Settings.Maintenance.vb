Namespace My

    ' The settings of the update check and the XL upgrade (the rest are in Settings.Designer.vb).
    Partial Friend NotInheritable Class MySettings

        'The vendor's update service, which names and serves the newest version of each product.
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:8742/")>
        Public ReadOnly Property UpdateServiceAddress() As String
            Get
                Return CType(Me("UpdateServiceAddress"), String)
            End Get
        End Property

        'The vendor's store, which sells the upgrade to the XL version.
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:8743/purchase")>
        Public ReadOnly Property StoreAddress() As String
            Get
                Return CType(Me("StoreAddress"), String)
            End Get
        End Property
    End Class
End Namespace
