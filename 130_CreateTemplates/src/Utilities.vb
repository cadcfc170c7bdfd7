''' <summary>
''' Shared helpers that turn a file path into a bare name pattern or base name, and find the layout
''' that an AutoCAD entity is drawn in. Both filename helpers remove the extension and folders the
''' same way. They differ in how they rewrite a leading B-number and trailing digits.
''' </summary>
Public Class Utilities
    Public Shared Function StripFilename(filename As String) As String
        Try
            Dim oFileInfo As New IO.FileInfo(filename)
            If oFileInfo.Extension IsNot Nothing AndAlso oFileInfo.Extension <> "" Then filename = oFileInfo.FullName.Substring(0, oFileInfo.FullName.Length - oFileInfo.Extension.Length)
            Dim temp() As String = filename.Split("\"c)
            filename = temp(temp.Length - 1)
            ' Example: C:\x\b12wall07.dwg is reduced to b12wall07 and becomes B#wall07. The
            ' trailing-digit step then makes it B#wall*.
            Dim regExVariant As String = Text.RegularExpressions.Regex.Replace(filename, "^b\d+", "B#", Text.RegularExpressions.RegexOptions.IgnoreCase)
            regExVariant = Text.RegularExpressions.Regex.Replace(regExVariant, "\d+\z", "*")
            Return regExVariant
        Catch ex As Exception
            ' Any failure, such as an invalid path, returns an empty string instead of throwing.
            Return ""
        End Try
    End Function


    Public Shared Function GetLayoutName(ByVal ent As Autodesk.AutoCAD.DatabaseServices.Entity) As String
        Dim idBlockTableRecord As Autodesk.AutoCAD.DatabaseServices.ObjectId = ent.BlockId
        ' GetObject relies on a transaction that the caller has already started.
        Dim btr As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord = _
            TryCast(ent.BlockId.GetObject _
            (Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead),  _
                Autodesk.AutoCAD.DatabaseServices.BlockTableRecord)
        ' Records for ordinary block definitions have no layout, so entities inside them give an
        ' empty name.
        If Not btr.LayoutId.IsNull Then
            Dim lay As Autodesk.AutoCAD.DatabaseServices.Layout = TryCast(btr.LayoutId.GetObject _
            (Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead),  _
                Autodesk.AutoCAD.DatabaseServices.Layout)
            Return lay.LayoutName
        Else
            Return String.Empty
        End If
    End Function

    Public Shared Function StripToBaseFilename(ByVal filename As String) As String
        ' Asterisks are dropped before the path is parsed.
        filename = filename.Replace("*", "")
        Try
            Dim oFileInfo As New IO.FileInfo(filename)
            If oFileInfo.Extension IsNot Nothing AndAlso oFileInfo.Extension <> "" Then filename = oFileInfo.FullName.Substring(0, oFileInfo.FullName.Length - oFileInfo.Extension.Length)
            Dim temp() As String = filename.Split("\"c)
            filename = temp(temp.Length - 1)
            ' The leading B-number is deleted and trailing digits are kept, so b12wall07 gives
            ' wall07.
            Dim regExVariant As String = Text.RegularExpressions.Regex.Replace(filename, "^b\d+", "", Text.RegularExpressions.RegexOptions.IgnoreCase)
            Return regExVariant
        Catch ex As Exception
            Return ""
        End Try
    End Function

End Class
