''' <summary>
''' The Save window the (hidden) File menu's Save opens modeless: a titled window. Patterns are saved through
''' Save Pattern (Pattern.Save).
''' </summary>
Public Class FormSave
    Inherits System.Windows.Forms.Form

    Public Sub New()
        Me.Text = "Save"
    End Sub

End Class
