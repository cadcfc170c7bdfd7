''' <summary>
''' The structures window the add-in opens on load in the bridge modeler (_ENGINENAME OpenBridgeModeler; its plainest
''' form: a window of its own, opened and shown).
''' </summary>
Public Class FrmMELTARAStructures
    Inherits Form

    Public Sub New()
        Text = "MELTARA Structures"
    End Sub
End Class
