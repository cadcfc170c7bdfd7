' Keeps a project's folder records and component metadata in an XML index file, Index.xml under
' ProjectPath, and looks folders up by name. Read replaces the caller's instance with the
' deserialized one, then fills each folder's SortedRFName so files can be found by lowercased
' relative name. getFAI returns an existing folder record and marks it loaded, or appends a new
' one through Add, which marks it not loaded. Folders can be Nothing until the first Add or Read,
' so members guard against that through LastIndex or If.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports KeySheetFiles

<XmlRoot("ProjectAttributes")> Public Class ProjectAttributeInfo
    Public ComponentMetadata As New cComponentMetadata
    <XmlElement("FolderData")> Public Folders() As FolderAttributeInfo

    ''' <summary>
    ''' Returns the highest index, not the length, and -1 when Folders is Nothing, so "0 To LastIndex()"
    ''' loops run zero times.
    ''' </summary>
    Private Function LastIndex() As Integer
        Try
            LastIndex = Folders.Length - 1
        Catch
            LastIndex = -1
        End Try
    End Function
    Public Sub setComponent(ByVal CMD As cComponentMetadata)
        ComponentMetadata = CMD
    End Sub
    ''' <summary>
    ''' Totals the Files arrays across all folders. A folder whose Files is Nothing adds nothing,
    ''' and a Nothing Folders gives 0 because LastIndex returns -1.
    ''' </summary>
    Public Function AllFiles() As Integer
        Dim cnt As Integer = 0
        Try
            For i As Integer = 0 To LastIndex()
                Try
                    cnt += Folders(i).Files.Length
                Catch

                End Try
            Next
        Catch ex As Exception
            Return 0
        End Try
        Return cnt
    End Function
    ''' <summary>
    ''' Appends fai and returns it. If growing the array fails, a fresh record that is not stored is
    ''' returned instead.
    ''' </summary>
    Public Function Add(ByVal fai As FolderAttributeInfo) As FolderAttributeInfo
        Try
            ' Grows the array by one, after which LastIndex() is the new last index. For example, with
            ' 3 folders LastIndex() goes from 2 to 3.
            ReDim Preserve Folders(LastIndex() + 1)
            Folders(LastIndex()) = New FolderAttributeInfo()
            Folders(LastIndex()) = fai
            Folders(LastIndex()).isLoaded = False
            Add = fai
        Catch ex As Exception
            Add = New FolderAttributeInfo
        End Try
    End Function
    ''' <summary>
    ''' Matching ignores case and is done after the name passes through StripSlash. A lookup error
    ''' is shown in a message box and falls through to adding a new folder.
    ''' </summary>
    Public Function getFAI(ByVal FolderName As String) As FolderAttributeInfo
        Dim fai As FolderAttributeInfo
        FolderName = modUtilities.StripSlash(FolderName)
        Try
            For Each fai In If(Folders, New FolderAttributeInfo() {})
                If fai.FolderName IsNot Nothing AndAlso fai.FolderName.ToLower() = FolderName.ToLower() Then
                    fai.isLoaded = True
                    Return fai
                End If
            Next
        Catch ex As Exception
            MsgBox("Error: " & ex.Message)
        End Try

        ' With no match, a new record built from the lowercased name is appended, so a later
        ' lookup of the same name finds it.
        Return Add(CurrentFAI.AddNew(FolderName.ToLower()))
    End Function
    ''' <summary>
    ''' Sets entries whose file no longer exists to Nothing in place, so Files keeps its length and
    ''' later code can meet Nothing entries. A folder whose Files is Nothing is skipped by the
    ''' catch.
    ''' </summary>
    Private Sub VerifyFiles()
        If Folders Is Nothing Then Exit Sub

        For i As Integer = 0 To Folders.Length - 1
            Try
                For j As Integer = 0 To Folders(i).Files.Length - 1
                    If Not getFileSpec(Folders(i).Files(j).NAME) Then
                        Folders(i).Files(j) = Nothing
                    End If
                Next
            Catch

            End Try
        Next
    End Sub
    Private Function getFileSpec(ByVal RelativeName As String) As Boolean
        Try
            ' The relative name's first two characters are dropped before joining it to
            ' ProjectPath, e.g. ".\a.txt" becomes ProjectPath & "\a.txt". Any path error counts as
            ' missing.
            getFileSpec = New FileInfo(ProjectPath & Mid(RelativeName, 3)).Exists
        Catch
            getFileSpec = False
        End Try
    End Function
    Public Shared Function Read(ByRef iPAI As ProjectAttributeInfo) As Boolean
        Dim lName As String
        Dim ser As XmlSerializer
        Dim fs As FileStream
        Dim fnfe As FileNotFoundException
        Dim foldercount As Integer
        Dim filecnt As Integer

        ' A Nothing iPAI throws here and gives False.
        Try
            lName = iPAI.AttrFileName
        Catch
            Return False
        End Try

        Try
            ' If opening fails, the outer Catch takes it and the function ends with the Boolean
            ' default False; a deserialization error likewise ends in False.
            fs = New FileStream(lName, FileMode.Open, FileAccess.Read)
            Try
                ser = New XmlSerializer(GetType(ProjectAttributeInfo))
                ' After this line iPAI refers to the newly read object, which is why the parameter
                ' is ByRef.
                iPAI = ser.Deserialize(fs)

                filecnt = 0
                ' Each key is a file's lowercased relative name and its value is that file's index
                ' in Files. A folder without a Files array is skipped by the inner catch.
                For i As Integer = 0 To iPAI.LastIndex()
                    Try
                        For j As Integer = 0 To iPAI.Folders(i).Files.Length - 1
                            filecnt += 1
                            iPAI.Folders(i).SortedRFName.Add(iPAI.Folders(i).Files(j).getRelativeName.ToLower, j)
                        Next
                    Catch
                    End Try
                Next

                Return True
            Catch fnfe
                Return False
            Catch ex As Exception

            Finally
                ' Closing in Finally releases the file whether or not deserialization succeeded.
                Try
                    fs.Close()
                Catch
                End Try
            End Try

        Catch ex As Exception

        End Try
    End Function


    Public ReadOnly Property AttrFileName() As String
        Get
            Try
                ' The DirectoryInfo is built only to test that ProjectPath is a usable path. If
                ' its constructor throws, the property is Nothing, and Read then returns False.
                Dim di As New DirectoryInfo(ProjectPath)
            Catch ex As Exception
                Return Nothing
            End Try
            Return ProjectPath & "\" & "Index.xml"
        End Get
    End Property

End Class
