''' <summary>
''' The notes window the add-in opens on load outside the bridge modeler (its plainest form: a window of its own,
''' opened and shown).
''' </summary>
Public Class FrmPlaceNotes
    Inherits Form

    Public Sub New()
        Text = "Place Notes"
    End Sub
End Class
