Namespace My

    ' The compiler's My template supplies Main and My.Application; this part names the form it opens.
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.TorsaNix.MainForm
        End Sub
    End Class

    ' My.Settings hands out the one MySettings instance.
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.TorsaNix.My.MySettings
            Get
                Return Global.TorsaNix.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
