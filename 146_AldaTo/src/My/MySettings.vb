Namespace My

    ''' <summary>
    ''' The add-in's settings: drop, bound to the file list's Name in the form's designer (its default is that list's
    ''' own name).
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("ListBox1")>
        Public Property drop() As String
            Get
                Return CType(Me("drop"), String)
            End Get
            Set(value As String)
                Me("drop") = value
            End Set
        End Property
    End Class
End Namespace
