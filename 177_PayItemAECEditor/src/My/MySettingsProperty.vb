' The My.Settings accessor for the settings class in MySettings.Designer.vb.
Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.PayItemAECEditor.My.MySettings
            Get
                Return Global.PayItemAECEditor.My.MySettings.Default
            End Get
        End Property

    End Module

End Namespace
