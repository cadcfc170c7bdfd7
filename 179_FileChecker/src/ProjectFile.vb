' Defines the object shape that XmlSerializer maps a project XML document onto, plus a Read method
' that loads one such document from disk. ProjectFile is the root: it holds a list of name/value
' Info entries, a list of named dates, and any number of KeySheetFiles blocks. Each block nests
' component metadata and drawing-file metadata, down to sheet outlines made of x/y/z points. All
' leaf values stay strings, so any numeric or Boolean parsing is up to callers. Read opens the
' file and deserializes it, returning Nothing instead of throwing when the file cannot be opened
' or does not match this shape.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

''' <summary>
''' With an empty namespace and IsNullable False, the root must be an unqualified ProjectFile
''' element, and Deserialize rejects a document whose root is anything else.
''' </summary>
<System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Public Class ProjectFile
    
    ''' <summary>
    ''' XmlArray means a File wrapper element whose children are Info elements; an Info element
    ''' outside that wrapper is not read into this array.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),  _
     System.Xml.Serialization.XmlArrayItemAttribute("Info", GetType(ProjectFileFileInfo), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=false)>  _
    Public File() As ProjectFileFileInfo
    
    ''' <summary>
    ''' Same wrapper pattern: a Dates element holding Date children, each carrying NAME, VALUE1 and
    ''' VALUE2 attributes.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),  _
     System.Xml.Serialization.XmlArrayItemAttribute("Date", GetType(ProjectFileDatesDate), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=false)>  _
    Public Dates() As ProjectFileDatesDate
    
    ''' <summary>
    ''' XmlElement on an array means no wrapper: each KeySheetFiles element directly under the root
    ''' becomes one entry, and the field stays Nothing when none appear.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("KeySheetFiles", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public KeySheetFiles() As ProjectFileKeySheetFiles
    
    ''' <summary>
    ''' Read from a NAME attribute on the root element itself.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public NAME As String

    ''' <summary>
    ''' Builds a new object from the file rather than filling this instance, so the caller must use
    ''' the return value; the instance it is called on is left untouched.
    ''' </summary>
    Public Function Read(ByVal fname As String) As FileChecker.ProjectFile
        Try
            ' Opened before the inner Try: if the path is missing or unreadable, the outer Catch
            ' handles it, and the function returns Nothing, the default of its return variable.
            Dim oXmlFile As New IO.FileStream(fname, System.IO.FileMode.Open, FileAccess.Read)
            Dim serializer As XmlSerializer

            Try
                ' A serializer for ProjectFile and every type it reaches is built anew on each
                ' call.
                serializer = New XmlSerializer(GetType(ProjectFile))
                ' Deserialize returns Object, which is converted to ProjectFile on assignment;
                ' malformed XML or a mismatched root lands in the Catch below.
                Read = serializer.Deserialize(oXmlFile)
                Exit Function
            Catch ex As Exception
                Read = Nothing
                Exit Function
            Finally
                ' Runs after both the success exit and the failure exit, so the stream is closed
                ' whether or not deserialization succeeded.
                oXmlFile.Close()
            End Try

        Catch e As Exception
            Exit Function
        End Try

        Return Nothing
    End Function

End Class

''' <summary>
''' One Info entry: a free-form NAME/VALUE pair held as attributes, so many such pairs can sit under
''' one File wrapper.
''' </summary>
Public Class ProjectFileFileInfo
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public NAME As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public VALUE As String
End Class

''' <summary>
''' A vertex of a state-plane outline; order, x, y and z are kept as text exactly as written in the
''' attributes.
''' </summary>
Public Class ProjectFileKeySheetFilesDgnMetadataSheetMetadataSheetLocationStatePlaneShape1Point1

    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public order As String

    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public x As String

    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public y As String

    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public z As String
End Class

''' <summary>
''' Has the same four attributes as the state-plane point type but binds to Plot; the two types are
''' not interchangeable in code even though their XML looks alike.
''' </summary>
Public Class ProjectFileKeySheetFilesDgnMetadataSheetMetadataSheetLocationPlotShapePoint

    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public order As String

    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public x As String

    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public y As String

    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public z As String
End Class

Public Class ProjectFileKeySheetFilesDgnMetadataSheetMetadataSheetLocation

    ''' <summary>
    ''' A jagged array mapped two levels deep: the Plot wrapper holds Shape elements (outer index),
    ''' and NestingLevel 1 says each Shape holds Point elements (inner index). Example: a Plot with
    ''' two Shape children of four Points each makes Plot(1)(3) the last point of the second shape.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("Shape", GetType(ProjectFileKeySheetFilesDgnMetadataSheetMetadataSheetLocationPlotShapePoint()), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=False),  _
     System.Xml.Serialization.XmlArrayItemAttribute("Point", GetType(ProjectFileKeySheetFilesDgnMetadataSheetMetadataSheetLocationPlotShapePoint), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=False, NestingLevel:=1),  _
     System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Plot()() As ProjectFileKeySheetFilesDgnMetadataSheetMetadataSheetLocationPlotShapePoint

    ''' <summary>
    ''' Mirrors Plot under different names: the StatePlane wrapper holds Shape1 elements, each
    ''' holding Point1 elements.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),  _
     System.Xml.Serialization.XmlArrayItemAttribute("Point1", GetType(ProjectFileKeySheetFilesDgnMetadataSheetMetadataSheetLocationStatePlaneShape1Point1), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=false, NestingLevel:=1), _
     System.Xml.Serialization.XmlArrayItemAttribute("Shape1", GetType(ProjectFileKeySheetFilesDgnMetadataSheetMetadataSheetLocationStatePlaneShape1Point1()), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=false)> _
    Public StatePlane()() As ProjectFileKeySheetFilesDgnMetadataSheetMetadataSheetLocationStatePlaneShape1Point1
End Class

''' <summary>
''' Carries a SheetComponent element's sequence attribute together with its text content, which
''' XmlText maps into Value.
''' </summary>
Public Class ProjectFileKeySheetFilesDgnMetadataSheetMetadataSheetComponent

    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public sequence As String

    <System.Xml.Serialization.XmlTextAttribute()>  _
    Public Value As String
End Class

''' <summary>
''' Holds the line1 and line2 attributes of a ProjectDescription element.
''' </summary>
Public Class ProjectFileKeySheetFilesDgnMetadataSheetMetadataProjectDescription

    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public line1 As String

    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public line2 As String
End Class

''' <summary>
''' Same two-line layout as the project description, bound to SheetDescription elements.
''' </summary>
Public Class ProjectFileKeySheetFilesDgnMetadataSheetMetadataSheetDescription

    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public line1 As String

    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public line2 As String
End Class

''' <summary>
''' One sheet's metadata: the simple fields are child elements with text content, and ref_id is an
''' attribute on the SheetMetadata element itself.
''' </summary>
Public Class ProjectFileKeySheetFilesDgnMetadataSheetMetadata

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Obsolete As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public DigitalSignature As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public County1 As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public County2 As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public FPI1 As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public FPI2 As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public StateRoadNumber As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public SheetNumber As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public SheetType As String

    <System.Xml.Serialization.XmlElementAttribute("SheetDescription", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public SheetDescription() As ProjectFileKeySheetFilesDgnMetadataSheetMetadataSheetDescription

    <System.Xml.Serialization.XmlElementAttribute("ProjectDescription", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public ProjectDescription() As ProjectFileKeySheetFilesDgnMetadataSheetMetadataProjectDescription

    ''' <summary>
    ''' IsNullable True lets an element marked xsi:nil appear in the array as Nothing, so code that
    ''' walks this array should check each entry.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("SheetComponent", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=True)> _
    Public SheetComponent() As ProjectFileKeySheetFilesDgnMetadataSheetMetadataSheetComponent

    ''' <summary>
    ''' Repeated SheetLocation elements with no wrapper; each one may carry both a Plot outline and
    ''' a StatePlane outline.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("SheetLocation", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public SheetLocation() As ProjectFileKeySheetFilesDgnMetadataSheetMetadataSheetLocation

    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public ref_id As String
End Class

Public Class ProjectFileKeySheetFilesDgnMetadataReferenceFilesReferenceFile

    <System.Xml.Serialization.XmlTextAttribute()>  _
    Public Value As String
End Class

''' <summary>
''' Three child elements whose text says where a drawing file sits; nothing here joins them into one
''' path.
''' </summary>
Public Class ProjectFileKeySheetFilesDgnMetadataFileLocation

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public ProjectRoot As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public FilePath As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public FileName As String
End Class

Public Class ProjectFileKeySheetFilesDgnMetadata

    ''' <summary>
    ''' The brackets let the keyword ReadOnly serve as a field name; the XML element is still named
    ''' ReadOnly.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    Public [ReadOnly] As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    Public Dimension As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    Public WorkingUnits As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    Public GlobalOrigin As String

    <System.Xml.Serialization.XmlElementAttribute("FileLocation", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    Public FileLocation() As ProjectFileKeySheetFilesDgnMetadataFileLocation

    ''' <summary>
    ''' The ReferenceFiles wrapper holds the ReferenceFile text values.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    <System.Xml.Serialization.XmlArrayItemAttribute("ReferenceFile", GetType(ProjectFileKeySheetFilesDgnMetadataReferenceFilesReferenceFile), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    Public ReferenceFiles() As ProjectFileKeySheetFilesDgnMetadataReferenceFilesReferenceFile

    ''' <summary>
    ''' Repeated SheetMetadata elements directly inside DgnMetadata, one array entry per element.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("SheetMetadata", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    Public SheetMetadata() As ProjectFileKeySheetFilesDgnMetadataSheetMetadata

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public ref_id As String

End Class

''' <summary>
''' Holds the attributes of one Component element inside a Components wrapper.
''' </summary>
Public Class ProjectFileKeySheetFilesComponentMetadataComponentsComponent

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public ref_id As String

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public name As String

End Class

Public Class ProjectFileKeySheetFilesComponentMetadata

    <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), _
     System.Xml.Serialization.XmlArrayItemAttribute("Component", GetType(ProjectFileKeySheetFilesComponentMetadataComponentsComponent), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=False)> _
    Public Components() As ProjectFileKeySheetFilesComponentMetadataComponentsComponent

    ''' <summary>
    ''' An attribute on ComponentMetadata; nothing here checks it against the ref_id values in
    ''' Components.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public primary_component As String

End Class

''' <summary>
''' One KeySheetFiles block: unwrapped ComponentMetadata and DgnMetadata lists, plus version and
''' build attributes kept as text.
''' </summary>
Public Class ProjectFileKeySheetFiles

    <System.Xml.Serialization.XmlElementAttribute("ComponentMetadata", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    Public ComponentMetadata() As ProjectFileKeySheetFilesComponentMetadata

    <System.Xml.Serialization.XmlElementAttribute("DgnMetadata", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    Public DgnMetadata() As ProjectFileKeySheetFilesDgnMetadata

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public version As String

    <System.Xml.Serialization.XmlAttributeAttribute()>
    Public build As String

End Class

Public Class ProjectFileDatesDate
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public NAME As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public VALUE1 As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public VALUE2 As String
End Class

''' <summary>
''' A second possible root: a NewDataSet element whose direct ProjectFile children fill Items. Read
''' does not use it, since its serializer is built for ProjectFile only.
''' </summary>
<System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Public Class NewDataSet
    
    <System.Xml.Serialization.XmlElementAttribute("ProjectFile")>  _
    Public Items() As ProjectFile
End Class

''' <summary>
''' A value type, so assigning a Fence copies all four corners rather than sharing them.
''' </summary>
Public Structure Fence
    'four corners of a polygon
    Dim p1 As Point2d
    Dim p2 As Point2d
    Dim p3 As Point2d
    Dim p4 As Point2d
End Structure
