' The My.Computer (file system) the window reads; the WPF project's My extension, with only what the program calls.
Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Module MyWpfExtension

        Private ReadOnly s_Computer As New Global.Microsoft.VisualBasic.Devices.Computer

        Friend ReadOnly Property Computer() As Global.Microsoft.VisualBasic.Devices.Computer
            Get
                Return s_Computer
            End Get
        End Property

    End Module

End Namespace
