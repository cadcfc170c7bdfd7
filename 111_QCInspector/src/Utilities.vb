' Shared helpers: one returns the name of the layout that owns a drawing entity, the other reduces
' a file path to a bare base name.
Imports Autodesk.AutoCAD.DatabaseServices

Public Class Utilities

    Public Shared Function GetLayoutName(ByVal ent As Entity) As String

        Dim blkId As ObjectId = ent.BlockId
        ' GetObject needs an active transaction on the entity's database.
        Dim blkTblRcd As BlockTableRecord = TryCast(ent.BlockId.GetObject(OpenMode.ForRead), BlockTableRecord)

        ' Block definitions that are not tied to a layout have a null LayoutId, so they return an
        ' empty string.
        If blkTblRcd.LayoutId.IsNull = False Then

            Dim lay As Layout = TryCast(blkTblRcd.LayoutId.GetObject(OpenMode.ForRead), Layout)
            Return lay.LayoutName

        End If

        Return String.Empty

    End Function

    Public Shared Function StripToBaseFilename(filename As String) As String

        filename = filename.Replace("*", "")

        Try

            Dim fi As New IO.FileInfo(filename)
            If fi.Extension IsNot Nothing AndAlso fi.Extension <> "" Then filename = fi.FullName.Substring(0, fi.FullName.Length - fi.Extension.Length)
            ' Only the last path segment, minus its extension, is kept.
            Dim fileparts() As String = filename.Split("\"c, "/"c)
            filename = fileparts(fileparts.Length - 1)
            ' For example, b12Panel3 becomes Panel3 and then Panel, while an all-digit name such
            ' as 1234 keeps its digits.
            Dim start As String = Text.RegularExpressions.Regex.Replace(filename, "^b\d+", "", Text.RegularExpressions.RegexOptions.IgnoreCase)
            If Not IsNumeric(start) Then start = Text.RegularExpressions.Regex.Replace(start, "\d+\z", "")
            Return start

        Catch ex As Exception

            Return ""

        End Try

    End Function

End Class
