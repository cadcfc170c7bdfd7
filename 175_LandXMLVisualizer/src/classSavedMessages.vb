''' <summary>
''' Log messages written while the list view is not to be updated (WriteLog with UpdateListView
''' False), kept in the order they came.
''' </summary>
Public Class classSavedMessages

    Private _messages As New List(Of String)

    Public ReadOnly Property Messages As List(Of String)
        Get
            Return _messages
        End Get
    End Property

End Class
