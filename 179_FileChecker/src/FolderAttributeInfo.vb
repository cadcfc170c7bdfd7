' Holds the attribute records for one folder's files, serialized as AttributeInfo elements under a
' NAME attribute naming the folder. Files stores the records, and SortedRFName maps each
' lowercased relative name to its slot in Files. AddUpdate keeps the two in step, and getIndex and
' getAttributes read through the map. SortedRFName is not serialized, so a deserialized instance
' starts with an empty map. AttrFileName derives the folder's XML file location from ProjectPath,
' and AddNew returns a fresh empty instance rather than changing this one.
Imports System.Xml.Serialization
Imports System.IO
Public Class FolderAttributeInfo
    '    from GARTAVIO     WorkingFolderCount()     project path should = false
    <XmlAttribute("NAME")> Public Folder As String

    <XmlElement("AttributeInfo", IsNullable:=False)> Public Files() As AttributeInfo2004
    <XmlIgnore()> Public SortedRFName As New SortedList


    Private Loaded As Boolean
    <XmlIgnore()> Public Property isLoaded() As Boolean
        Set(ByVal Value As Boolean)
            Loaded = Value
        End Set
        Get
            Return Loaded
        End Get
    End Property

    Public ReadOnly Property FolderName() As String
        Get
            ' Nothing compares equal to "" in VB string comparison, so a failed AttrFileName also
            ' makes this return Nothing.
            Dim fn As String = AttrFileName()
            If fn <> "" Then
                Dim fi As FileInfo = New FileInfo(fn)
                Return fi.DirectoryName
            End If
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property AttrFileName() As String
        Get
            Try
                Dim di As New DirectoryInfo(ProjectPath)
                ' The project root keeps its XML at ProjectPath plus its own name. Any other
                ' folder keeps it inside itself, named after its last segment. This comparison
                ' ignores case.
                If String.Compare(Folder, di.Name, True) = 0 Then
                    Return ProjectPath + di.Name + ".xml"
                Else
                    ' fi.Name is the last segment of Folder, so Folder "civil\design" gives a file
                    ' named "design.xml" inside that folder.
                    Dim fi As New FileInfo(Folder)
                    Return ProjectPath + AppendSlash(Folder) + fi.Name + ".xml" ' ProjectPath + \Project-Discipline\Design_Documents\Project-Discipline.xml"
                End If
            Catch ex As Exception
                Return Nothing
            End Try

        End Get
    End Property
    ''' <summary>
    ''' Returns False only when the stripped folder name, or the directory's own name if stripping
    ''' leaves nothing, matches Folder ignoring case. A Nothing Folder throws in ToLower and gives
    ''' True.
    ''' </summary>
    Public Function NotEqual(ByVal FolderName As String) As Boolean
        Dim fn As String = StripProjectPath(FolderName)
        If fn = "" Then
            Try
                Dim di As New DirectoryInfo(FolderName)
                fn = di.Name
            Catch ex As Exception

            End Try

        End If
        Try
            If fn.ToLower = Folder.ToLower() Then Return False
            Return True
        Catch ex As Exception
            Return True
        End Try

    End Function

    Public Sub AddUpdate(ByVal ai As AttributeInfo2004)
        Dim indx As Integer = Me.getIndex(ai.getRelativeName())
        Dim ObjIndex As Integer = indx
        If indx = -1 Then
            ' LastIndex() is the last index, so this grows Files by one. Nothing gives length 1 and
            ' length 3 gives length 4. The new entry goes in the last slot.
            ReDim Preserve Files(LastIndex() + 1)
            ObjIndex = LastIndex()
            Files(ObjIndex) = ai
            ' Keys are lowercased here and in getIndex, so lookups ignore case.
            SortedRFName.Add(ai.getRelativeName.ToLower, ObjIndex)
        Else
            Files(ObjIndex) = ai
            ' The record is replaced in place, and its map entry is rewritten with the index it
            ' already holds.
            SortedRFName.SetByIndex(SortedRFName.IndexOfKey(ai.getRelativeName.ToLower), ObjIndex)
        End If


    End Sub
    ''' <summary>
    ''' Files is Nothing before the first add; Length then throws and the catch returns -1.
    ''' </summary>
    Public Function LastIndex() As Integer
        ' return the number of elements in the array
        Try
            Return Files.Length - 1
        Catch ex As Exception
            Return -1
        End Try

    End Function
    Public Function getIndex(ByVal RelativeName As String) As Integer
        Try
            ' The SortedList indexer returns Nothing for a missing key, which maps to -1; a
            ' Nothing name throws and also gives -1.
            Dim fileIndex As Object = SortedRFName(RelativeName.ToLower)
            If Not (fileIndex Is Nothing) Then Return CInt(fileIndex)
            Return (-1)
        Catch ex As Exception
            Return -1
        End Try

    End Function
    Public Function getAttributes(ByVal RelativeName As String) As AttributeInfo2004
        Try
            Dim fileIndex As Object = SortedRFName(RelativeName.ToLower) ' New file must be updated with the Discpline Number
            If Not (fileIndex Is Nothing) Then Return Files(CInt(fileIndex))
            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' The project root is named by its lowercased directory name and any other folder by its
    ''' lowercased project-relative path. An error leaves Folder as Nothing.
    ''' </summary>
    Friend Function AddNew(ByVal FolderName As String) As FolderAttributeInfo
        Dim fai As New FolderAttributeInfo
        Try
            Dim di As New DirectoryInfo(ProjectPath)
            If FolderName.ToLower = StripSlash(ProjectPath).ToLower Then
                fai.Folder = di.Name.ToLower
            Else
                fai.Folder = StripProjectPath(FolderName).ToLower
            End If

        Catch ex As Exception

        End Try
        ' Leaving Files as Nothing makes LastIndex report -1, so the first AddUpdate creates a
        ' one-slot array.
        fai.Files = Nothing
        fai.SortedRFName.Clear()
        Return fai
    End Function
End Class
