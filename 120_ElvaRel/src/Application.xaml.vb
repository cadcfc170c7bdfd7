' The program's start: the WPF application definition, which opens MainWindow.
Class Application

End Class
