' Records one file's attributes as XML: its folder, path relative to the project, base name,
' extension and size, plus the creation, last-write and last-read times. It also carries empty
' slots for SHA-1, description and the extended attributes. The path constructor fills these from
' FileInfo, and getRelativeName rebuilds a relative name from the stored Path, Name and Extension
' slots. Write serializes the whole object. Callers depend on fixed slot positions in the INFO
' arrays, so the order set in the constructors must not change.
Imports System.Xml.Serialization
Imports System.IO

<XmlRoot("ProjectFile", IsNullable:=False)> _
Public Class AttributeInfo2004

    'this is the content of the project file
    <XmlAttribute("NAME")> Public NAME As String

    <XmlElement("File")> Public FileInfo As New cFile
    Public Class cFile
        <XmlElement("Info")> Public INFO() As INFO
        Public Sub New()
            ' Seven slots, 0 to 6; slots 1, 2 and 3 are read back by position in getRelativeName.
            ReDim INFO(6)
            INFO(0) = New INFO("Discipline")
            INFO(1) = New INFO("Path")
            INFO(2) = New INFO("Name")
            INFO(3) = New INFO("Extension")
            INFO(4) = New INFO("Size")
            INFO(5) = New INFO("SHA-1")
            INFO(6) = New INFO("Description")
        End Sub
    End Class

    <XmlElement("Dates")> Public DateInfo As New cDate1

    Public Class cDate1
        <XmlElement("Date")> Public INFO() As INFO1

        Public Sub New()
            ReDim INFO(3)
            INFO(0) = New INFO1("Created")
            INFO(1) = New INFO1("Last Modified")
            INFO(2) = New INFO1("Last Read")
        End Sub
    End Class
    ''' <summary>
    ''' A named timestamp whose date half goes in VALUE1 and whose 12-hour time half goes in VALUE2.
    ''' </summary>
    Public Class INFO1
        <XmlAttribute("NAME")> Public NAME As String
        <XmlAttribute("VALUE1")> Public VALUE1 As String
        <XmlAttribute("VALUE2")> Public VALUE2 As String

        ''' <summary>
        ''' XmlSerializer needs a parameterless constructor to rebuild instances on read.
        ''' </summary>
        Public Sub New()

        End Sub
        Public Sub New(ByVal name1 As String)
            NAME = name1
        End Sub

    End Class
    Public ExtendedAttributes As New cExtendedAttributes
    Public Class cExtendedAttributes
        <XmlElement("Info")> Public INFO() As INFO
        Public Sub New()
            ReDim INFO(2)
            INFO(0) = New INFO("Comments", "")
            INFO(1) = New INFO("Group", "")
            INFO(2) = New INFO("Type", "")
        End Sub
    End Class

    Public SIBuild As String    '.cal
    Public MinedDate As String
    Public DgnMetadata As New KeySheetFiles.cDgnMetadata

    Public Class INFO
        <XmlAttribute("NAME")> Public NAME As String
        <XmlAttribute("VALUE")> Public VALUE As String
        Public Sub New()

        End Sub
        Public Sub New(ByVal name1 As String)
            NAME = name1
        End Sub

        Public Sub New(ByVal name1 As String, ByVal value1 As String)
            Me.NAME = name1
            Me.VALUE = value1
        End Sub
    End Class

    Public Sub New()

    End Sub
    Public Sub New(ByVal fname As String)
        Dim fi As FileInfo = New FileInfo(fname)

        ' DirectoryName is treated as a file path, so this yields the last folder segment, and
        ' text after a dot in it is dropped: "C:\P\Sheets.v2" gives "Sheets".
        FileInfo.INFO(0).VALUE = IO.Path.GetFileNameWithoutExtension(fi.DirectoryName)
        ' The two-character ".\" prefix is removed again by Mid(..., 3) in getRelativeName.
        FileInfo.INFO(1).VALUE = ".\" + getRelativePath(fi)
        FileInfo.INFO(2).VALUE = IO.Path.GetFileNameWithoutExtension(fi.Name)
        FileInfo.INFO(3).VALUE = ExtensionNoDot(fi)
        FileInfo.INFO(4).VALUE = CStr(fi.Length)

        DateInfo.INFO(0).VALUE1 = Format(fi.CreationTime, "MM/dd/yyyy")
        DateInfo.INFO(1).VALUE1 = Format(fi.LastWriteTime, "MM/dd/yyyy")
        DateInfo.INFO(2).VALUE1 = Format(fi.LastAccessTime, "MM/dd/yyyy")

        DateInfo.INFO(0).VALUE2 = Format(fi.CreationTime, "hh:mm:ss tt")
        DateInfo.INFO(1).VALUE2 = Format(fi.LastWriteTime, "hh:mm:ss tt")
        DateInfo.INFO(2).VALUE2 = Format(fi.LastAccessTime, "hh:mm:ss tt")


        NAME = ".\" & StripProjectPath(fi.FullName)
    End Sub
    ''' <summary>
    ''' Cuts the project-stripped full name just before the first "\" plus the file name, so
    ''' "Civil\Design\a.dgn" gives "Civil\Design". If that text is absent, InStr gives 0, Mid gets
    ''' length -1 and throws, and the catch returns "".
    ''' </summary>
    Private Function getRelativePath(fi As FileInfo) As String
        Dim path As String = ""
        Try
            path = StripProjectPath(fi.FullName)
            Dim indx As Integer = InStr(path, "\" + fi.Name)
            path = Mid(path, 1, indx - 1)
            Return path
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Path ".\Civil", Name "a" and Extension "dgn" give "Civil\a.dgn". A bare ".\" path gives
    ''' "\a.dgn", and the leading slash is then removed.
    ''' </summary>
    Public Function getRelativeName() As String
        Try
            Dim nm As String = Mid(FileInfo.INFO(1).VALUE, 3) + "\" + _
            FileInfo.INFO(2).VALUE + "." + FileInfo.INFO(3).VALUE
            If Mid(nm, 1, 1) = "\" Then
                nm = Mid(nm, 2)
            End If
            Return nm
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Errors opening or serializing are passed to the caller.
    ''' </summary>
    Public Sub Write(ByVal fn As String)
        Try
            ' The StreamWriter replaces any existing file at fn, and Finally closes it even when
            ' serialization fails.
            Dim objStreamWriter As New StreamWriter(fn)
            Try
                Dim x As New XmlSerializer(GetType(AttributeInfo2004))
                x.Serialize(objStreamWriter, Me)
            Catch ex As Exception
                Throw ex
            Finally
                ' this ensures that no resources is held
                ' even if there is an error this closes the File.
                objStreamWriter.Close()
            End Try
        Catch ex As Exception
            Throw
        End Try
    End Sub
End Class
