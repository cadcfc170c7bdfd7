Imports Autodesk.AutoCAD.DatabaseServices

Namespace EntityManagerCore
''' <summary>
''' Finds an area by the ID of its label (written here; the project named it and declared it nowhere). A label ID
''' is the label prefix and the entity's handle; Find zooms to the entity with that handle.
''' </summary>
Public Class formFindID
    Inherits Form

    Friend WithEvents TextBoxID As TextBox
    Friend WithEvents ButtonFind As Button
    Friend WithEvents LabelStatus As Label

    Public Sub New()
        Text = "Find Area by ID"
        Size = New Size(320, 130)
        StartPosition = FormStartPosition.CenterParent
        TextBoxID = New TextBox With {.Location = New Point(10, 10), .Width = 200}
        ButtonFind = New Button With {.Text = "Find", .Location = New Point(220, 8)}
        LabelStatus = New Label With {.Location = New Point(10, 45), .Width = 290}
        Controls.AddRange(New Control() {TextBoxID, ButtonFind, LabelStatus})
        AcceptButton = ButtonFind
    End Sub

    Private Sub ButtonFind_Click(sender As Object, e As EventArgs) Handles ButtonFind.Click
        Dim words() As String = Trim(TextBoxID.Text).Split(" "c)
        Dim value As Long
        If Not Long.TryParse(words(words.Length - 1), Globalization.NumberStyles.HexNumber, Nothing, value) Then
            LabelStatus.Text = "Not an ID."
            Return
        End If
        Dim id As ObjectId = ObjectId.Null
        Try
            id = doc.Database.GetObjectId(False, New Handle(value), 0)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
        If id.IsNull OrElse id.IsErased Then
            LabelStatus.Text = "No entity with ID " & words(words.Length - 1) & "."
            Return
        End If
        LabelStatus.Text = "Found " & words(words.Length - 1) & "."
        frmMain.DisplayObjectExtents(id)
    End Sub
End Class
End Namespace
