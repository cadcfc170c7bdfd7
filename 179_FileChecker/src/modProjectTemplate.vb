Imports System.IO

Module modProjectTemplate


    ' Writes the project template to a temp folder.
    ' Returns the path to the project's dirlist.txt or ""
    Public Function WriteProjectTemplate(ByVal TemplatePath As String) As String
        ' Write project template (dirlist.txt) to the Folder
        Try
            ' GetTempPath ends with a backslash, so plain concatenation gives a valid path.
            ' The name is fixed, so each call replaces the previous list.
            Dim ProjTemplatePath As String = Path.GetTempPath() & "dirlist.txt"
            Dim ok As Boolean = WriteDirList_txt(ProjTemplatePath, TemplatePath)
            If ok Then
                Return ProjTemplatePath
            End If

        Catch ex As Exception
        End Try

        Return ""
    End Function


    ' Write the project template to the temp folder given in the property setting TemplateLocation.  (Requires Write
    ' access to the Temp folder - or wherever the user puts the project template folder.  Normally \Windows\Temp).
    Private Function WriteDirList_txt(ByVal fname As String, ByVal location As String) As Boolean
        Try
            Dim fi As FileInfo
            fi = New FileInfo(fname)
            ' A failed delete is ignored. The StreamWriter below overwrites the file anyway,
            ' or fails and the function returns False.
            If fi.Exists Then fi.Delete()
        Catch ex As Exception
            ' Don't care.
        End Try

        Try
            ' If the file cannot be opened, the outer Catch ends the function, which then
            ' returns the default False.
            Dim sw As StreamWriter = New StreamWriter(fname)
            Try
                Dim di As DirectoryInfo
                di = New DirectoryInfo(location)
                RecurseFolders(di, sw, 0)
                Return True

            Catch ex As Exception
                Return False
            Finally
                sw.Close()
            End Try
        Catch ex As Exception
            ' Don't care.
        End Try
    End Function

    ' Recurse all the Folders and create the dirlist file.  We have to do this since My.Computer.FileSystem.FindInFiles
    ' sorts folders alphabetically, but Project Templates requires a Depth-First approach.
    Private Sub RecurseFolders(ByVal di As DirectoryInfo, ByVal sw As StreamWriter, ByVal Level As Integer)
        For Each d As DirectoryInfo In di.GetDirectories
            ' Each line holds the depth, a space and the folder name, such as "0 Design", "1
            ' Sheets", "0 Reports". A folder's subfolders always follow it directly. The top
            ' folder itself and any files are not written.
            sw.WriteLine(Level.ToString & " " & d.Name)
            RecurseFolders(d, sw, Level + 1)
        Next
    End Sub

End Module
