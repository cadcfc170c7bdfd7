' Defines XmlSerializer-bound classes for an XML document that lists files, each with its
' location, format, models and reference files, plus sheet metadata such as counties, sheet
' numbers and plot and state-plane points. LoadSheetInfo reads such a document from disk and
' returns the new object through its ByRef parameter. Add and LastIndex grow the DgnMetadata array
' one entry at a time. Attribute-tagged fields become XML attributes, XmlText fields become
' element content, and untagged public fields become child elements named after the field.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

Public Class KeySheetFiles
    <XmlAttribute("version")> Public version As String
    <XmlAttribute("build")> Public build As String

    Public Class cComponentMetadata
        <XmlAttribute("primary_component")> Public primary_component As Integer
        Public Components As New cComponents
    End Class

    Public Class cComponents
        <XmlElement("Component")> Public Component As cComponent()
    End Class

    Public Class cComponent
        ''' <summary>
        ''' This field is untagged, so Text is a child element named Text, unlike
        ''' cSheetComponent.Text, which is the element's own content.
        ''' </summary>
        Public Text As String
        <XmlAttribute("ref_id")> Public ref_id As Integer
        <XmlAttribute("name")> Public name As String
    End Class

    Public ComponentMetadata As New cComponentMetadata

    Public Class cDgnMetadata
        <XmlAttribute("ref_id")> Public ref_id As String

        Public Class cFileLocation
            Public ProjectRoot As String
            Public FilePath As String
            Public FileName As String
        End Class

        Public FileLocation As New cFileLocation
        ''' <summary>
        ''' ReadOnly is a Visual Basic keyword, so the field has another name and XmlElement maps it
        ''' back to a ReadOnly element.
        ''' </summary>
        <XmlElement("ReadOnly")> Public sReadOnly As String
        Public FileFormat As String
        Public FileVersion As String

        Public Class cReferenceFiles
            <XmlElement("ReferenceFile")> Public ReferenceFile() As String
        End Class

        Public Class cModels
            <XmlAttribute("active")> Public active As String
            <XmlElement("Model")> Public Model() As cModel

            Public Class cModel
                <XmlAttribute("name")> Public name As String
                <XmlAttribute("description")> Public description As String
                Public Dimension As String
                Public WorkingUnits As String
                Public GlobalOrigin As String

                Public ReferenceFiles As New cReferenceFiles
            End Class
        End Class

        ''' <summary>
        ''' Unlike FileLocation, Models is not created with New, so it stays Nothing until it is set
        ''' or read from XML, and it is left out when serializing.
        ''' </summary>
        Public Models As cModels

        Public Class cSheetMetadata

            Public Class cSheetLocation
                Public Plot As New cPlot
                Public StatePlane As New cStatePlane
            End Class

            Public Class cPlot
                Public Shape As New cShape
            End Class

            Public Class cStatePlane
                Public Shape As New cShape
            End Class

            Public Class cPoints
                <XmlAttribute("order")> Public order As String
                <XmlAttribute("x")> Public x As String = "0"
                <XmlAttribute("y")> Public y As String = "0"
                <XmlAttribute("z")> Public z As String = "0"
            End Class

            Public Class cShape
                ''' <summary>
                ''' Point(3) declares four slots, with indices 0 to 3.
                ''' </summary>
                <XmlElement("Point")> Public Point(3) As cPoints

                ''' <summary>
                ''' Filling every slot makes a newly built shape serialize as four Point elements,
                ''' each with x, y and z of "0" and no order attribute.
                ''' </summary>
                Public Sub New()
                    Point(0) = New cPoints
                    Point(1) = New cPoints
                    Point(2) = New cPoints
                    Point(3) = New cPoints
                End Sub
            End Class

            Public Class cSheetComponent
                <XmlText> Public Text As String
                <XmlAttribute("sequence")> Public sequence As Integer
            End Class

            Public Class cSheetDescription
                <XmlText> Public Text As String
                <XmlAttribute("line1")> Public line1 As String
                <XmlAttribute("line2")> Public line2 As String
            End Class

            <XmlAttribute("ref_id")> Public ref_id As String
            <XmlAttribute("model")> Public model As String
            Public Plot As String
            Public Obsolete As String
            Public DigitalSignature As String
            Public County1 As String
            Public County2 As String
            Public FPI1 As String
            Public FPI2 As String
            Public StateRoadNumber As String
            Public SheetNumber As String
            Public SheetRevision As String
            <XmlElement("SheetDescription")> Public SheetDescription As New cSheetDescription
            Public ProjectDescription As String
            Public SheetType As String
            Public SheetLocation As New cSheetLocation
            Public SheetComponent As New cSheetComponent
        End Class

        <XmlElement("SheetMetadata")> Public SheetMetadata() As [cSheetMetadata]

        ''' <summary>
        ''' Same rule as the outer LastIndex: highest index, or -1 when there are no sheets.
        ''' </summary>
        Function LastIndex() As Integer
            Try
                Return SheetMetadata.Length - 1
            Catch ex As Exception
                Return -1
            End Try
        End Function
    End Class
    <XmlElement("DgnMetadata")> Public DgnMetadata() As cDgnMetadata

    ''' <summary>
    ''' For example, with two entries LastIndex is 1, so ReDim gives upper bound 2 and the new item
    ''' lands at index 2. On a Nothing array LastIndex is -1, so ReDim(0) creates the first slot.
    ''' </summary>
    Sub Add(ByVal DgnMetadata1 As cDgnMetadata)
        ReDim Preserve DgnMetadata(LastIndex() + 1)
        ' LastIndex() is evaluated again after the resize, so it already points at the new last slot.
        DgnMetadata(LastIndex()) = DgnMetadata1
    End Sub

    Function LastIndex() As Integer
        Try
            ' When DgnMetadata is Nothing, reading Length throws and the catch turns that into -1,
            ' which Add relies on.
            Return DgnMetadata.Length - 1
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' The method works only through sf: the deserialized object replaces the caller's reference,
    ''' and Me is left unchanged.
    ''' </summary>
    Friend Sub LoadSheetInfo(ByRef sf As KeySheetFiles, ByVal fName As String)
        ' Any failure, such as a missing file or malformed XML, ends in the empty outer Catch, so
        ' sf keeps its previous value and the caller sees no exception.
        Try
            Dim fs As New FileStream(fName, FileMode.Open, FileAccess.Read)
            Try
                Dim sr As New XmlSerializer(GetType(KeySheetFiles))
                Dim settings As New XmlReaderSettings()
                ' DTDs are skipped and the resolver is Nothing, so reading fetches no external
                ' documents or entities.
                settings.DtdProcessing = DtdProcessing.Ignore
                settings.XmlResolver = Nothing
                ' The root element must be KeySheetFiles, the serializer's default root name for
                ' this type, or Deserialize throws.
                sf = CType(sr.Deserialize(XmlReader.Create(fs, settings)), KeySheetFiles)
            Catch ex As Exception
                Throw ex
            Finally
                ' This runs whether deserialization succeeded or threw, so the file is closed
                ' before the outer Catch.
                fs.Close()
            End Try
        Catch ex As Exception
        End Try
    End Sub
End Class
