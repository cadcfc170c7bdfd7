' The program's start: the WPF application definition, which opens the LanbeRio window.
Class Application

End Class
