Imports System.ComponentModel

' Test-side stand-ins for the few WPF types the part's window code uses (WPF does not run under
' Mono), and the MainWindow partial that the XAML compiler would generate from MainWindow.xaml:
' its named controls, made in InitializeComponent.
Namespace Global.System.Windows

    Public Class RoutedEventArgs
        Inherits EventArgs
    End Class

    Public Class Window
        Public Property Title As String
        Public Property IsClosed As Boolean
        Public Event Closing As CancelEventHandler

        Public Sub Close()
            Dim e As New CancelEventArgs
            RaiseEvent Closing(Me, e)
            If Not e.Cancel Then IsClosed = True
        End Sub
    End Class

End Namespace

Namespace Global.System.Windows.Controls

    Public Class Control
        Public Property Content As Object
    End Class

    Public Class Button
        Inherits Control
        Public Event Click(sender As Object, e As Global.System.Windows.RoutedEventArgs)

        ''' <summary>What a click does: raises Click.</summary>
        Public Sub PerformClick()
            RaiseEvent Click(Me, New Global.System.Windows.RoutedEventArgs)
        End Sub
    End Class

    Public Class ToggleButton
        Inherits Control
        Public Property IsChecked As Boolean? = False
    End Class

    Public Class RadioButton
        Inherits ToggleButton
    End Class

    Public Class CheckBox
        Inherits ToggleButton
    End Class

End Namespace

Partial Public Class MainWindow
    Inherits Global.System.Windows.Window

    Friend WithEvents btnCurrUser As Global.System.Windows.Controls.RadioButton
    Friend WithEvents btnAllUsers As Global.System.Windows.Controls.RadioButton
    Friend WithEvents cbDeleteFolder As Global.System.Windows.Controls.CheckBox
    Friend WithEvents btnScrub As Global.System.Windows.Controls.Button
    Friend WithEvents btnClose As Global.System.Windows.Controls.Button

    ''' <summary>The controls of MainWindow.xaml, as it sets them (current user checked).</summary>
    Public Sub InitializeComponent()
        btnCurrUser = New Global.System.Windows.Controls.RadioButton With {.Content = "Current user only", .IsChecked = True}
        btnAllUsers = New Global.System.Windows.Controls.RadioButton With {.Content = "All users on this computer"}
        cbDeleteFolder = New Global.System.Windows.Controls.CheckBox With {.Content = "Delete folder contents?"}
        btnScrub = New Global.System.Windows.Controls.Button With {.Content = "Scrub"}
        btnClose = New Global.System.Windows.Controls.Button With {.Content = "Close"}
    End Sub
End Class
