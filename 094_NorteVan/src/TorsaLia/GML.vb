' Loads a project file into a tree of plain objects by XML deserialization; the file is never
' parsed by hand. Read opens the file, turns off DTD handling and external resolution, and lets
' XmlSerializer build the GML root with its single Project. A Project holds arrays of Subsurface
' and Bridge entries, which fan out into holes, test records, lab specimens, piers, piles and
' shafts, each a nested class of GML. Every attribute field is a String, so numbers and dates are
' kept exactly as written and nothing is checked or converted. On any failure Read shows a message
' box and returns Nothing, which the filename constructor turns into an object whose GMLProject
' stays Nothing.
Namespace TorsaLia


    ''' <summary>
    ''' The root element must be named GML, matched case-sensitively and with no XML namespace; a
    ''' file whose root differs makes Deserialize throw, which Read reports and turns into Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlRoot("GML")> _
    Public Class GML
        ''' <summary>
        ''' Holds the one Project child of the root. If the file has no Project element, or the load
        ''' fails, this stays Nothing, so callers must test it before walking into SubsurfaceEntries
        ''' or BridgeEntries.
        ''' </summary>
        <System.Xml.Serialization.XmlElement("Project")> _
        Public GMLProject As GML.Project

        ''' <summary>
        ''' Loads through the shared Read and copies over only the GMLProject reference from the
        ''' temporary object it returns, rather than copying fields one by one. On failure the user
        ''' has already seen Read's message box, and the constructor still finishes with GMLProject
        ''' left as Nothing, so creating an object does not prove the file loaded.
        ''' </summary>
        Public Sub New(ByVal filename As String)
            Dim loaded As GML = Read(filename)
            ' Read returns Nothing after any error, so the copy is skipped and no exception
            ' reaches the caller.
            If loaded IsNot Nothing Then
                GMLProject = loaded.GMLProject
            End If

        End Sub

        ''' <summary>
        ''' XmlSerializer needs a public parameterless constructor to create the root object, so
        ''' this overload must stay even though it does nothing. Calling it directly gives an empty
        ''' object with GMLProject set to Nothing.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Deserializes one file and returns the new GML, or Nothing after showing an error box.
        ''' The Return inside the Try only runs after Deserialize succeeds, the Finally runs before
        ''' that value is handed back, and the Return Nothing at the end is reached only through the
        ''' Catch. Because the error is shown to the user here, callers see only Nothing and get no
        ''' exception or message text to act on.
        ''' </summary>
        Public Shared Function Read(ByVal fname As String) As GML
            ' Declared outside the Try so the Finally block can reach it. It stays unassigned if
            ' anything before or during the FileStream constructor throws.
            Dim fileHandle As System.IO.FileStream

            Try
                ' Building the serializer from GetType(GML) covers the whole nested class tree,
                ' since the serializer follows every field type reachable from the root.
                Dim gmlSerializer As New System.Xml.Serialization.XmlSerializer(GetType(GML))
                ' FileMode.Open requires the file to exist; a missing file, a bad path or a denied
                ' read lands in the Catch like any parse error.
                fileHandle = New System.IO.FileStream(fname, IO.FileMode.Open, IO.FileAccess.Read)
                ' DtdProcessing.Ignore skips a DOCTYPE instead of throwing on it, and a Nothing
                ' XmlResolver stops the reader from fetching any external file or URI. With these
                ' settings, a file that carries a DOCTYPE still loads, with its DTD left out.
                Dim readerSettings As New System.Xml.XmlReaderSettings()
                readerSettings.DtdProcessing = System.Xml.DtdProcessing.Ignore
                readerSettings.XmlResolver = Nothing
                ' DirectCast is enough because this serializer was built for GML and only returns
                ' that type. A malformed document, a wrong root name or a bad value makes
                ' Deserialize throw into the Catch. Unknown elements and attributes are skipped
                ' without error, so a file whose names differ from the strings below loads with
                ' those fields left as Nothing.
                Return DirectCast(gmlSerializer.Deserialize(System.Xml.XmlReader.Create(fileHandle, readerSettings)), GML)
            Catch ex As Exception
                ' XmlSerializer wraps the real cause in an outer exception, so the inner message
                ' is used when there is one. It replaces the outer text rather than joining both,
                ' so the outer message is not shown in that case.
                Dim errorMessage As String = ex.Message
                If ex.InnerException IsNot Nothing Then errorMessage = ex.InnerException.Message.ToString
                ' A modal critical box is shown, so the call blocks until the user closes it. That
                ' makes Read unsuitable for code that runs without a user interface.
                MsgBox("Error in GML.Read routine" & vbLf & "File: " & fname & vbLf & errorMessage, MsgBoxStyle.Critical)
            Finally
                ' Close gets its own Try so that any error raised while closing, including when
                ' the stream was never opened, is dropped. The result already chosen, the loaded
                ' object or Nothing, then still reaches the caller.
                Try
                    fileHandle.Close()
                Catch ex As Exception

                End Try
            End Try

            ' Reached only after the Catch has handled an error, because a successful Deserialize
            ' already returned.
            Return Nothing
        End Function

        ''' <summary>
        ''' Maps the Project element. Its attributes describe the project, and its Subsurface and
        ''' Bridge children hold the site and structure data. A missing attribute leaves its field
        ''' as Nothing, and an attribute written as an empty string gives an empty string, so
        ''' callers can tell the two apart.
        ''' </summary>
        Public Class Project
            ''' <summary>
            ''' The string in each XmlAttribute, not the field name, sets the XML name. A field can
            ''' be renamed without changing the file format, but editing the string changes which
            ''' attribute is read.
            ''' </summary>
            <System.Xml.Serialization.XmlAttribute("Project_Number")> Public Project_Number As String
            <System.Xml.Serialization.XmlAttribute("Name")> Public Name As String
            ''' <summary>
            ''' Base coordinates and station are stored as text exactly as written. For example,
            ''' Base_Latitude="29.6500" stays "29.6500", not 29.65, and nothing here checks that it
            ''' is a number.
            ''' </summary>
            <System.Xml.Serialization.XmlAttribute("Base_Latitude")> Public Base_Latitude As String
            <System.Xml.Serialization.XmlAttribute("Base_Longitude")> Public Base_Longitude As String
            <System.Xml.Serialization.XmlAttribute("Base_Station")> Public Base_Station As String
            <System.Xml.Serialization.XmlAttribute("Base_Offset")> Public Base_Offset As String
            <System.Xml.Serialization.XmlAttribute("Comment")> Public Comment As String
            <System.Xml.Serialization.XmlAttribute("Financial_Number")> Public Financial_Number As String
            <System.Xml.Serialization.XmlAttribute("County")> Public County As String
            <System.Xml.Serialization.XmlAttribute("Description")> Public Description As String
            <System.Xml.Serialization.XmlAttribute("Contract_No")> Public Contract_No As String
            <System.Xml.Serialization.XmlAttribute("ReportPublicly_FileName")> Public ReportPublicly_FileName As String
            <System.Xml.Serialization.XmlAttribute("ReportGUID_FileName")> Public ReportGUID_FileName As String
            <System.Xml.Serialization.XmlAttribute("ReportFileName")> Public ReportFileName As String
            ''' <summary>
            ''' The same lock, submit, review, district and approval attribute names appear on
            ''' Project, Hole, LabRockEntries, LabSoilEntries and Pile. Each class maps its own
            ''' copy, so a change to one set does not carry over to the others.
            ''' </summary>
            <System.Xml.Serialization.XmlAttribute("Data_Locked")> Public Data_Locked As String
            <System.Xml.Serialization.XmlAttribute("Submit_By")> Public Submit_By As String
            <System.Xml.Serialization.XmlAttribute("Submit_Date")> Public Submit_Date As String
            <System.Xml.Serialization.XmlAttribute("Submit_Lock")> Public Submit_Lock As String
            <System.Xml.Serialization.XmlAttribute("Review_By")> Public Review_By As String
            <System.Xml.Serialization.XmlAttribute("Review_Date")> Public Review_Date As String
            <System.Xml.Serialization.XmlAttribute("Review_Approve")> Public Review_Approve As String
            <System.Xml.Serialization.XmlAttribute("District_By")> Public District_By As String
            <System.Xml.Serialization.XmlAttribute("District_Date")> Public District_Date As String
            <System.Xml.Serialization.XmlAttribute("District_Approve")> Public District_Approve As String
            <System.Xml.Serialization.XmlAttribute("DOT_Approve")> Public DOT_Approve As String
            <System.Xml.Serialization.XmlAttribute("DOT_By")> Public DOT_By As String
            <System.Xml.Serialization.XmlAttribute("DOT_Date")> Public DOT_Date As String
            ''' <summary>
            ''' XmlElement on an array maps repeated Subsurface children with no wrapper element.
            ''' Two Subsurface elements give a length-2 array, and none leaves the field as Nothing
            ''' rather than an empty array, so loops must check for Nothing first.
            ''' </summary>
            <System.Xml.Serialization.XmlElement("Subsurface")> Public SubsurfaceEntries() As GML.Subsurface
            ''' <summary>
            ''' Bridge children are collected the same way as Subsurface ones, Nothing when the
            ''' project has none.
            ''' </summary>
            <System.Xml.Serialization.XmlElement("Bridge")> Public BridgeEntries() As GML.Bridge
        End Class

        ''' <summary>
        ''' A plain grouping element: it carries no attributes of its own and only collects Hole
        ''' children, Nothing when it has none.
        ''' </summary>
        Public Class Subsurface
            <System.Xml.Serialization.XmlElement("Hole")> Public HoleEntries() As GML.Hole
        End Class

        ''' <summary>
        ''' Maps one Hole element: where it is, its ground and water values, workflow status, and
        ''' seven kinds of test record held as child arrays.
        ''' </summary>
        Public Class Hole
            <System.Xml.Serialization.XmlAttribute("Hole_Name")> Public Hole_Name As String
            <System.Xml.Serialization.XmlAttribute("SI_Unit")> Public SI_Unit As String
            <System.Xml.Serialization.XmlAttribute("Latitude")> Public Latitude As String
            <System.Xml.Serialization.XmlAttribute("Longitude")> Public Longitude As String
            <System.Xml.Serialization.XmlAttribute("Station")> Public Station As String
            <System.Xml.Serialization.XmlAttribute("Offset")> Public Offset As String
            <System.Xml.Serialization.XmlAttribute("CL_Reference")> Public CL_Reference As String
            <System.Xml.Serialization.XmlAttribute("Top_of_Boring")> Public Top_of_Boring As String
            ''' <summary>
            ''' Planar coordinates are kept as text beside Latitude/Longitude and Station/Offset.
            ''' Nothing here checks that the different position fields agree.
            ''' </summary>
            <System.Xml.Serialization.XmlAttribute("x_Coordinate")> Public x_Coordinate As String
            <System.Xml.Serialization.XmlAttribute("y_Coordinate")> Public y_Coordinate As String
            <System.Xml.Serialization.XmlAttribute("Ground_Elev")> Public Ground_Elev As String
            <System.Xml.Serialization.XmlAttribute("GWT")> Public GWT As String
            <System.Xml.Serialization.XmlAttribute("County")> Public County As String
            ''' <summary>
            ''' Boring_Date is raw text, so its format is whatever the file used, and any date
            ''' parsing is left to the caller.
            ''' </summary>
            <System.Xml.Serialization.XmlAttribute("Boring_Date")> Public Boring_Date As String
            <System.Xml.Serialization.XmlAttribute("Section")> Public Section As String
            <System.Xml.Serialization.XmlAttribute("Township")> Public Township As String
            <System.Xml.Serialization.XmlAttribute("Range")> Public Range As String
            <System.Xml.Serialization.XmlAttribute("PDF")> Public PDF As String
            <System.Xml.Serialization.XmlAttribute("Station_Descriptors")> Public Station_Descriptors As String
            <System.Xml.Serialization.XmlAttribute("CoordinateSystem")> Public CoordinateSystem As String
            <System.Xml.Serialization.XmlAttribute("Datum")> Public Datum As String
            <System.Xml.Serialization.XmlAttribute("Data_Locked")> Public Data_Locked As String
            <System.Xml.Serialization.XmlAttribute("Submit_By")> Public Submit_By As String
            <System.Xml.Serialization.XmlAttribute("Submit_Date")> Public Submit_Date As String
            <System.Xml.Serialization.XmlAttribute("Submit_Lock")> Public Submit_Lock As String
            <System.Xml.Serialization.XmlAttribute("Review_By")> Public Review_By As String
            <System.Xml.Serialization.XmlAttribute("Review_Date")> Public Review_Date As String
            <System.Xml.Serialization.XmlAttribute("Review_Approve")> Public Review_Approve As String
            <System.Xml.Serialization.XmlAttribute("District_By")> Public District_By As String
            <System.Xml.Serialization.XmlAttribute("District_Date")> Public District_Date As String
            <System.Xml.Serialization.XmlAttribute("District_Approve")> Public District_Approve As String
            <System.Xml.Serialization.XmlAttribute("DOT_Approve")> Public DOT_Approve As String
            <System.Xml.Serialization.XmlAttribute("DOT_By")> Public DOT_By As String
            <System.Xml.Serialization.XmlAttribute("DOT_Date")> Public DOT_Date As String
            ''' <summary>
            ''' Each test kind is a separate repeated child. For example, a Hole with two SPT
            ''' elements and no CPT ends with SPT of length 2 and CPT as Nothing, so each array
            ''' needs its own Nothing check.
            ''' </summary>
            <System.Xml.Serialization.XmlElement("CPT")> Public CPT() As GML.CPTEntries
            <System.Xml.Serialization.XmlElement("SPT")> Public SPT() As GML.SPTEntries
            <System.Xml.Serialization.XmlElement("Lab_Rock")> Public Lab_Rock() As GML.LabRockEntries
            <System.Xml.Serialization.XmlElement("Lab_Soil")> Public Lab_Soil() As GML.LabSoilEntries
            <System.Xml.Serialization.XmlElement("PMT")> Public PMT() As GML.PMTEntries
            <System.Xml.Serialization.XmlElement("VST")> Public VST() As GML.VSTEntries
            <System.Xml.Serialization.XmlElement("DMT")> Public DMT() As GML.DMTEntries
        End Class

        ''' <summary>
        ''' Maps one SPT element, with run settings and equipment as attributes and the readings as
        ''' repeated SPT_Data children.
        ''' </summary>
        Public Class SPTEntries
            <System.Xml.Serialization.XmlAttribute("SI_Unit")> Public SI_Unit As String
            <System.Xml.Serialization.XmlAttribute("Test_Date")> Public Test_Date As String
            <System.Xml.Serialization.XmlAttribute("Report_Date")> Public Report_Date As String
            <System.Xml.Serialization.XmlAttribute("Casing_Length")> Public Casing_Length As String
            <System.Xml.Serialization.XmlAttribute("Seasonal_High_Water")> Public Seasonal_High_Water As String
            <System.Xml.Serialization.XmlAttribute("Water_24hr")> Public Water_24hr As String
            <System.Xml.Serialization.XmlAttribute("Grout_Quantity")> Public Grout_Quantity As String
            <System.Xml.Serialization.XmlAttribute("SPT_Type")> Public SPT_Type As String
            <System.Xml.Serialization.XmlAttribute("Eft_Energy_Ratio")> Public Eft_Energy_Ratio As String
            <System.Xml.Serialization.XmlAttribute("Company")> Public Company As String
            <System.Xml.Serialization.XmlAttribute("Spoon_Inside")> Public Spoon_Inside As String
            <System.Xml.Serialization.XmlAttribute("Spoon_Outside")> Public Spoon_Outside As String
            ''' <summary>
            ''' The attribute names are matched case-sensitively, so "Hammer_drop" and
            ''' "Hammer_weight" must appear in the file with exactly this casing even though
            ''' Hammer_Type uses a capital T.
            ''' </summary>
            <System.Xml.Serialization.XmlAttribute("Hammer_drop")> Public Hammer_drop As String
            <System.Xml.Serialization.XmlAttribute("Hammer_weight")> Public Hammer_weight As String
            <System.Xml.Serialization.XmlAttribute("Comment")> Public Comment As String
            <System.Xml.Serialization.XmlAttribute("Submit_By")> Public Submit_By As String
            <System.Xml.Serialization.XmlAttribute("Submit_Date")> Public Submit_Date As String
            <System.Xml.Serialization.XmlAttribute("Hammer_Type")> Public Hammer_Type As String
            <System.Xml.Serialization.XmlAttribute("Hole_Support")> Public Hole_Support As String
            <System.Xml.Serialization.XmlAttribute("PayItemNo")> Public PayItemNo As String
            ''' <summary>
            ''' Readings come in the order they appear in the file. No sorting by depth or elevation
            ''' is applied.
            ''' </summary>
            <System.Xml.Serialization.XmlElement("SPT_Data")> Public SPT_Data() As GML.SPTData
        End Class

        ''' <summary>
        ''' Maps one SPT_Data reading. Elev and Depth are both stored, and no check keeps them
        ''' consistent.
        ''' </summary>
        Public Class SPTData
            <System.Xml.Serialization.XmlAttribute("Elev")> Public Elev As String
            <System.Xml.Serialization.XmlAttribute("Depth")> Public Depth As String
            ''' <summary>
            ''' This attribute name starts with a lowercase letter, unlike its neighbours, and must
            ''' match the file exactly.
            ''' </summary>
            <System.Xml.Serialization.XmlAttribute("reportedTestResult")> Public reportedTestResult As String
            ''' <summary>
            ''' N is kept as text, so a value such as "50/3" survives unchanged, whereas a numeric
            ''' field would fail on it.
            ''' </summary>
            <System.Xml.Serialization.XmlAttribute("N")> Public N As String
            <System.Xml.Serialization.XmlAttribute("Soil")> Public Soil As String
            <System.Xml.Serialization.XmlAttribute("USCS")> Public USCS As String
            <System.Xml.Serialization.XmlAttribute("AASHTO")> Public AASHTO As String
            <System.Xml.Serialization.XmlAttribute("Note")> Public Note As String
            <System.Xml.Serialization.XmlAttribute("Interval")> Public Interval As String
            <System.Xml.Serialization.XmlAttribute("Predescript")> Public Predescript As String
            ''' <summary>
            ''' The field is PostDescript while the XML attribute is "Postdescript"; the string sets
            ''' the name read from the file, and SoilSpecimen maps the same attribute into a field
            ''' spelled Postdescript.
            ''' </summary>
            <System.Xml.Serialization.XmlAttribute("Postdescript")> Public PostDescript As String
        End Class

        ''' <summary>
        ''' Maps one CPT element, with its settings as attributes and readings as repeated CPT_Data
        ''' children. Unlike SPTEntries it has no hammer or spoon fields.
        ''' </summary>
        Public Class CPTEntries
            <System.Xml.Serialization.XmlAttribute("SI_Unit")> Public SI_Unit As String
            <System.Xml.Serialization.XmlAttribute("Test_Date")> Public Test_Date As String
            <System.Xml.Serialization.XmlAttribute("Report_Date")> Public Report_Date As String
            <System.Xml.Serialization.XmlAttribute("Ratio_a")> Public Ratio_a As String
            <System.Xml.Serialization.XmlAttribute("Ratio_b")> Public Ratio_b As String
            <System.Xml.Serialization.XmlAttribute("Company")> Public Company As String
            <System.Xml.Serialization.XmlAttribute("Cone_angle")> Public Cone_angle As String
            <System.Xml.Serialization.XmlAttribute("Rod_dia")> Public Rod_dia As String
            <System.Xml.Serialization.XmlAttribute("Comment")> Public Comment As String
            <System.Xml.Serialization.XmlAttribute("Submit_By")> Public Submit_By As String
            <System.Xml.Serialization.XmlAttribute("Submit_Date")> Public Submit_Date As String
            <System.Xml.Serialization.XmlAttribute("PayItemNo")> Public PayItemNo As String
            <System.Xml.Serialization.XmlAttribute("Analysis_type")> Public Analysis_type As String
            ''' <summary>
            ''' Left as Nothing when the element holds no CPT_Data children.
            ''' </summary>
            <System.Xml.Serialization.XmlElement("CPT_Data")> Public CPT_Data() As GML.CPTData
        End Class

        ''' <summary>
        ''' Maps one CPT_Data reading. Every value, including the short-named ones, is copied as
        ''' text with no unit conversion; SI_Unit sits on the parent entry, and nothing here applies
        ''' it.
        ''' </summary>
        Public Class CPTData
            <System.Xml.Serialization.XmlAttribute("Elev")> Public Elev As String
            <System.Xml.Serialization.XmlAttribute("Depth")> Public Depth As String
            <System.Xml.Serialization.XmlAttribute("qt")> Public qt As String
            <System.Xml.Serialization.XmlAttribute("fs")> Public fs As String
            <System.Xml.Serialization.XmlAttribute("u2")> Public u2 As String
            <System.Xml.Serialization.XmlAttribute("u0")> Public u0 As String
            <System.Xml.Serialization.XmlAttribute("q2")> Public q2 As String
        End Class

        ''' <summary>
        ''' Maps one Lab_Rock element, holding workflow attributes and repeated Core children. It
        ''' has no Company attribute, unlike LabSoilEntries.
        ''' </summary>
        Public Class LabRockEntries
            <System.Xml.Serialization.XmlAttribute("SI_Unit")> Public SI_Unit As String
            <System.Xml.Serialization.XmlAttribute("Test_Date")> Public Test_Date As String
            <System.Xml.Serialization.XmlAttribute("Report_Date")> Public Report_Date As String
            <System.Xml.Serialization.XmlAttribute("Submit_By")> Public Submit_By As String
            <System.Xml.Serialization.XmlAttribute("Submit_Date")> Public Submit_Date As String
            <System.Xml.Serialization.XmlAttribute("Data_Locked")> Public Data_Locked As String
            <System.Xml.Serialization.XmlAttribute("Submit_Lock")> Public Submit_Lock As String
            <System.Xml.Serialization.XmlAttribute("Review_By")> Public Review_By As String
            <System.Xml.Serialization.XmlAttribute("Review_Date")> Public Review_Date As String
            <System.Xml.Serialization.XmlAttribute("Review_Approve")> Public Review_Approve As String
            <System.Xml.Serialization.XmlAttribute("District_By")> Public District_By As String
            <System.Xml.Serialization.XmlAttribute("District_Date")> Public District_Date As String
            <System.Xml.Serialization.XmlAttribute("District_Approve")> Public District_Approve As String
            <System.Xml.Serialization.XmlAttribute("DOT_Approve")> Public DOT_Approve As String
            <System.Xml.Serialization.XmlAttribute("DOT_By")> Public DOT_By As String
            <System.Xml.Serialization.XmlAttribute("DOT_Date")> Public DOT_Date As String
            ''' <summary>
            ''' Core children are gathered into this array, which is Nothing when there are none.
            ''' </summary>
            <System.Xml.Serialization.XmlElement("Core")> Public Core() As GML.CoreEntries
        End Class

        ''' <summary>
        ''' Maps one Core run with its depth and elevation range, its measurements and any rock
        ''' specimens taken from it.
        ''' </summary>
        Public Class CoreEntries
            <System.Xml.Serialization.XmlAttribute("Company")> Public Company As String
            <System.Xml.Serialization.XmlAttribute("Core_Size")> Public Core_Size As String
            <System.Xml.Serialization.XmlAttribute("Core_Run")> Public Core_Run As String
            <System.Xml.Serialization.XmlAttribute("Length")> Public Length As String
            <System.Xml.Serialization.XmlAttribute("Recovery")> Public Recovery As String
            <System.Xml.Serialization.XmlAttribute("RQD")> Public RQD As String
            <System.Xml.Serialization.XmlAttribute("Submit_By")> Public Submit_By As String
            <System.Xml.Serialization.XmlAttribute("Submit_Date")> Public Submit_Date As String
            ''' <summary>
            ''' The range ends are four separate strings. Nothing checks that StartDepth is above
            ''' EndDepth or that depths and elevations agree.
            ''' </summary>
            <System.Xml.Serialization.XmlAttribute("StartElev")> Public StartElev As String
            <System.Xml.Serialization.XmlAttribute("EndElev")> Public EndElev As String
            <System.Xml.Serialization.XmlAttribute("StartDepth")> Public StartDepth As String
            <System.Xml.Serialization.XmlAttribute("EndDepth")> Public EndDepth As String
            <System.Xml.Serialization.XmlAttribute("Test_Date")> Public Test_Date As String
            <System.Xml.Serialization.XmlAttribute("Report_Date")> Public Report_Date As String
            <System.Xml.Serialization.XmlAttribute("Comment")> Public Comment As String
            ''' <summary>
            ''' Specimens come in file order and stay Nothing when the core has none.
            ''' </summary>
            <System.Xml.Serialization.XmlElement("Rock_Specimen")> Public Rock_Specimen() As GML.RockSpecimen
        End Class

        ''' <summary>
        ''' Maps one Rock_Specimen: sample label, measured properties and an optional erosion test.
        ''' </summary>
        Public Class RockSpecimen
            <System.Xml.Serialization.XmlAttribute("Sample")> Public Sample As String
            <System.Xml.Serialization.XmlAttribute("Length")> Public Length As String
            <System.Xml.Serialization.XmlAttribute("Dry_Unit_Weight")> Public Dry_Unit_Weight As String
            <System.Xml.Serialization.XmlAttribute("Description")> Public Description As String
            ''' <summary>
            ''' These lowercase names must match the file exactly. SoilData uses the same qu and qt
            ''' attribute names on a different class.
            ''' </summary>
            <System.Xml.Serialization.XmlAttribute("qu")> Public qu As String
            <System.Xml.Serialization.XmlAttribute("qt")> Public qt As String
            <System.Xml.Serialization.XmlAttribute("E50")> Public E50 As String
            <System.Xml.Serialization.XmlAttribute("E100")> Public E100 As String
            <System.Xml.Serialization.XmlAttribute("E_Mass")> Public E_Mass As String
            <System.Xml.Serialization.XmlAttribute("Epsilon100")> Public Epsilon100 As String
            <System.Xml.Serialization.XmlAttribute("Epsilon50")> Public Epsilon50 As String
            <System.Xml.Serialization.XmlAttribute("Submit_By")> Public Submit_By As String
            <System.Xml.Serialization.XmlAttribute("Submit_Date")> Public Submit_Date As String
            <System.Xml.Serialization.XmlAttribute("Core_Diameter")> Public Core_Diameter As String
            ''' <summary>
            ''' A single, not repeated, element. If it is missing the field is Nothing.
            ''' </summary>
            <System.Xml.Serialization.XmlElement("Erosion")> Public Erosion As GML.ErosionEntry
        End Class

        ''' <summary>
        ''' Maps an Erosion test: header attributes and a repeated list of Erosion_Data points.
        ''' </summary>
        Public Class ErosionEntry
            <System.Xml.Serialization.XmlAttribute("SI_Unit")> Public SI_Unit As String
            <System.Xml.Serialization.XmlAttribute("Company")> Public Company As String
            <System.Xml.Serialization.XmlAttribute("Submit_By")> Public Submit_By As String
            <System.Xml.Serialization.XmlAttribute("Submit_Date")> Public Submit_Date As String
            ''' <summary>
            ''' Points keep file order; Nothing when the test lists none.
            ''' </summary>
            <System.Xml.Serialization.XmlElement("Erosion_Data")> Public Erosion_Data() As GML.ErosionData
        End Class

        ''' <summary>
        ''' One pressure and erosion-rate pair, both kept as text.
        ''' </summary>
        Public Class ErosionData
            <System.Xml.Serialization.XmlAttribute("Pressure")> Public Pressure As String
            <System.Xml.Serialization.XmlAttribute("Erosion_Rate")> Public Erosion_Rate As String
        End Class

        ''' <summary>
        ''' Maps one Lab_Soil element, holding lab details, workflow attributes and repeated Tube
        ''' children.
        ''' </summary>
        Public Class LabSoilEntries
            <System.Xml.Serialization.XmlAttribute("Company")> Public Company As String
            <System.Xml.Serialization.XmlAttribute("Test_Date")> Public Test_Date As String
            <System.Xml.Serialization.XmlAttribute("Report_Date")> Public Report_Date As String
            <System.Xml.Serialization.XmlAttribute("Comment")> Public Comment As String
            <System.Xml.Serialization.XmlAttribute("SI_Unit")> Public SI_Unit As String
            <System.Xml.Serialization.XmlAttribute("Submit_By")> Public Submit_By As String
            <System.Xml.Serialization.XmlAttribute("Submit_Date")> Public Submit_Date As String
            <System.Xml.Serialization.XmlAttribute("Data_Locked")> Public Data_Locked As String
            <System.Xml.Serialization.XmlAttribute("Submit_Lock")> Public Submit_Lock As String
            <System.Xml.Serialization.XmlAttribute("Review_By")> Public Review_By As String
            <System.Xml.Serialization.XmlAttribute("Review_Date")> Public Review_Date As String
            <System.Xml.Serialization.XmlAttribute("Review_Approve")> Public Review_Approve As String
            <System.Xml.Serialization.XmlAttribute("District_By")> Public District_By As String
            <System.Xml.Serialization.XmlAttribute("District_Date")> Public District_Date As String
            <System.Xml.Serialization.XmlAttribute("District_Approve")> Public District_Approve As String
            <System.Xml.Serialization.XmlAttribute("DOT_Approve")> Public DOT_Approve As String
            <System.Xml.Serialization.XmlAttribute("DOT_By")> Public DOT_By As String
            <System.Xml.Serialization.XmlAttribute("DOT_Date")> Public DOT_Date As String
            ''' <summary>
            ''' Tube children are gathered into this array, which is Nothing when there are none.
            ''' </summary>
            <System.Xml.Serialization.XmlElement("Tube")> Public Tube() As GML.TubeEntries
        End Class

        ''' <summary>
        ''' Maps one Tube with its dates and flags and the soil specimens cut from it.
        ''' </summary>
        Public Class TubeEntries
            <System.Xml.Serialization.XmlAttribute("Tube_Name")> Public Tube_Name As String
            <System.Xml.Serialization.XmlAttribute("Test_Date")> Public Test_Date As String
            <System.Xml.Serialization.XmlAttribute("Report_Date")> Public Report_Date As String
            ''' <summary>
            ''' Disturbed is kept as text, not Boolean, so any value in the file is accepted.
            ''' </summary>
            <System.Xml.Serialization.XmlAttribute("Disturbed")> Public Disturbed As String
            <System.Xml.Serialization.XmlAttribute("Comment")> Public Comment As String
            <System.Xml.Serialization.XmlAttribute("SI_Unit")> Public SI_Unit As String
            <System.Xml.Serialization.XmlAttribute("Submit_By")> Public Submit_By As String
            <System.Xml.Serialization.XmlAttribute("Submit_Date")> Public Submit_Date As String
            <System.Xml.Serialization.XmlAttribute("Submit_Lock")> Public Submit_Lock As String
            ''' <summary>
            ''' The field is named Soil_Speciman while the XML element is "Soil_Specimen"; only the
            ''' string decides which children are read.
            ''' </summary>
            <System.Xml.Serialization.XmlElement("Soil_Specimen")> Public Soil_Speciman() As GML.SoilSpecimen
        End Class

        ''' <summary>
        ''' Maps one Soil_Specimen: classification, index and strength properties, a depth and
        ''' elevation range and three optional test blocks. Its Postdescript field is spelled with a
        ''' lowercase d, unlike SPTData's PostDescript.
        ''' </summary>
        Public Class SoilSpecimen
            <System.Xml.Serialization.XmlAttribute("Submit_By")> Public Submit_By As String
            <System.Xml.Serialization.XmlAttribute("Submit_Date")> Public Submit_Date As String
            <System.Xml.Serialization.XmlAttribute("Sample")> Public Sample As String
            <System.Xml.Serialization.XmlAttribute("Soil")> Public Soil As String
            <System.Xml.Serialization.XmlAttribute("USCS")> Public USCS As String
            <System.Xml.Serialization.XmlAttribute("AASHTO")> Public AASHTO As String
            <System.Xml.Serialization.XmlAttribute("Organic_Content")> Public Organic_Content As String
            ''' <summary>
            ''' Short attribute names are matched exactly as written, lowercase included.
            ''' </summary>
            <System.Xml.Serialization.XmlAttribute("fi")> Public fi As String
            <System.Xml.Serialization.XmlAttribute("c")> Public c As String
            <System.Xml.Serialization.XmlAttribute("Su")> Public Su As String
            <System.Xml.Serialization.XmlAttribute("OCR")> Public OCR As String
            <System.Xml.Serialization.XmlAttribute("Total_Unit_Weight")> Public Total_Unit_Weight As String
            <System.Xml.Serialization.XmlAttribute("Dry_Unit_Weight")> Public Dry_Unit_Weight As String
            <System.Xml.Serialization.XmlAttribute("Permeability_k")> Public Permeability_k As String
            <System.Xml.Serialization.XmlAttribute("Void_Ratio")> Public Void_Ratio As String
            <System.Xml.Serialization.XmlAttribute("Moisture_Content")> Public Moisture_Content As String
            ''' <summary>
            ''' These index values are separate strings, and nothing here checks them against each
            ''' other.
            ''' </summary>
            <System.Xml.Serialization.XmlAttribute("LL")> Public LL As String
            <System.Xml.Serialization.XmlAttribute("PL")> Public PL As String
            <System.Xml.Serialization.XmlAttribute("PI")> Public PI As String
            <System.Xml.Serialization.XmlAttribute("Dr")> Public Dr As String
            <System.Xml.Serialization.XmlAttribute("Optimum_Moisture_Content")> Public Optimum_Moisture_Content As String
            <System.Xml.Serialization.XmlAttribute("Max_Dry_Unit_Weight")> Public Max_Dry_Unit_Weight As String
            <System.Xml.Serialization.XmlAttribute("Cc")> Public Cc As String
            <System.Xml.Serialization.XmlAttribute("Cr")> Public Cr As String
            <System.Xml.Serialization.XmlAttribute("Pre_Consolidation_Stress")> Public Pre_Consolidation_Stress As String
            <System.Xml.Serialization.XmlAttribute("Constraint_Modulus")> Public Constraint_Modulus As String
            <System.Xml.Serialization.XmlAttribute("E50")> Public E50 As String
            <System.Xml.Serialization.XmlAttribute("E100")> Public E100 As String
            <System.Xml.Serialization.XmlAttribute("Epsilon50")> Public Epsilon50 As String
            <System.Xml.Serialization.XmlAttribute("Epsilon100")> Public Epsilon100 As String
            <System.Xml.Serialization.XmlAttribute("Predescript")> Public Predescript As String
            <System.Xml.Serialization.XmlAttribute("Postdescript")> Public Postdescript As String
            ''' <summary>
            ''' As in CoreEntries, the start and end depths and elevations are raw text with no
            ''' ordering check.
            ''' </summary>
            <System.Xml.Serialization.XmlAttribute("StartDepth")> Public StartDepth As String
            <System.Xml.Serialization.XmlAttribute("EndDepth")> Public EndDepth As String
            <System.Xml.Serialization.XmlAttribute("StartElev")> Public StartElev As String
            <System.Xml.Serialization.XmlAttribute("EndElev")> Public EndElev As String
            <System.Xml.Serialization.XmlAttribute("Length")> Public Length As String
            ''' <summary>
            ''' Each of these three tests is a single optional child; any one can be Nothing while
            ''' the others are present.
            ''' </summary>
            <System.Xml.Serialization.XmlElement("Oedometer")> Public Oedometer As GML.OedometerData
            <System.Xml.Serialization.XmlElement("Consolidation")> Public Consolidation As GML.ConsolidationData
            <System.Xml.Serialization.XmlElement("Sieve_Analysis")> Public Sieve_Analysis As GML.Sieve_AnalysisData
        End Class

        ''' <summary>
        ''' Maps the Oedometer element's attributes. It has no child elements.
        ''' </summary>
        Public Class OedometerData
            <System.Xml.Serialization.XmlAttribute("Company")> Public Company As String
            <System.Xml.Serialization.XmlAttribute("SI_Unit")> Public SI_Unit As String
            <System.Xml.Serialization.XmlAttribute("Test_Date")> Public Test_Date As String
            <System.Xml.Serialization.XmlAttribute("Report_Date")> Public Report_Date As String
            ''' <summary>
            ''' The field is named Operatr while the XML attribute stays "Operator", which is a
            ''' reserved word in Visual Basic. ConsolidationData uses the same mapping.
            ''' </summary>
            <System.Xml.Serialization.XmlAttribute("Operator")> Public Operatr As String
            <System.Xml.Serialization.XmlAttribute("Sample_Height")> Public Sample_Height As String
            <System.Xml.Serialization.XmlAttribute("Solid_Height")> Public Solid_Height As String
            <System.Xml.Serialization.XmlAttribute("Insitu_Stress")> Public Insitu_Stress As String
        End Class

        ''' <summary>
        ''' Maps the Consolidation element's attributes. It has no child elements.
        ''' </summary>
        Public Class ConsolidationData
            <System.Xml.Serialization.XmlAttribute("Company")> Public Company As String
            <System.Xml.Serialization.XmlAttribute("Test_Date")> Public Test_Date As String
            <System.Xml.Serialization.XmlAttribute("Report_Date")> Public Report_Date As String
            <System.Xml.Serialization.XmlAttribute("Operator")> Public Operatr As String
            <System.Xml.Serialization.XmlAttribute("Pressure")> Public Pressure As String
            <System.Xml.Serialization.XmlAttribute("Taylor_Cv")> Public Taylor_Cv As String
            <System.Xml.Serialization.XmlAttribute("Casagrande_Cv")> Public Casagrande_Cv As String
            <System.Xml.Serialization.XmlAttribute("C_alpha")> Public C_alpha As String
        End Class

        ''' <summary>
        ''' Maps a Sieve_Analysis: header attributes, one Sieve_Size element and one Percentage
        ''' element.
        ''' </summary>
        Public Class Sieve_AnalysisData
            <System.Xml.Serialization.XmlAttribute("Submit_By")> Public Submit_By As String
            <System.Xml.Serialization.XmlAttribute("Submit_Date")> Public Submit_Date As String
            <System.Xml.Serialization.XmlAttribute("Company")> Public Company As String
            <System.Xml.Serialization.XmlAttribute("Test_Date")> Public Test_Date As String
            <System.Xml.Serialization.XmlAttribute("Description")> Public Description As String
            <System.Xml.Serialization.XmlAttribute("D50")> Public D50 As String
            ''' <summary>
            ''' The field is spelled Seive_Size while the element is "Sieve_Size"; the string is
            ''' what the reader matches.
            ''' </summary>
            <System.Xml.Serialization.XmlElement("Sieve_Size")> Public Seive_Size As GML.Sieve_SizeData
            ''' <summary>
            ''' Percentage and Sieve_Size are separate optional children. Either can be Nothing when
            ''' the other is present.
            ''' </summary>
            <System.Xml.Serialization.XmlElement("Percentage")> Public Percentage As GML.PercentageData
        End Class

        ''' <summary>
        ''' Holds 24 numbered size attributes, Size1 to Size24, as text. Unused slots stay Nothing.
        ''' Nothing in this class links a Size to the Passing_Sieve with the same number, so any
        ''' pairing is left to the code that reads these objects.
        ''' </summary>
        Public Class Sieve_SizeData
            <System.Xml.Serialization.XmlAttribute("Size1")> Public Size1 As String
            <System.Xml.Serialization.XmlAttribute("Size2")> Public Size2 As String
            <System.Xml.Serialization.XmlAttribute("Size3")> Public Size3 As String
            <System.Xml.Serialization.XmlAttribute("Size4")> Public Size4 As String
            <System.Xml.Serialization.XmlAttribute("Size5")> Public Size5 As String
            <System.Xml.Serialization.XmlAttribute("Size6")> Public Size6 As String
            <System.Xml.Serialization.XmlAttribute("Size7")> Public Size7 As String
            <System.Xml.Serialization.XmlAttribute("Size8")> Public Size8 As String
            <System.Xml.Serialization.XmlAttribute("Size9")> Public Size9 As String
            <System.Xml.Serialization.XmlAttribute("Size10")> Public Size10 As String
            <System.Xml.Serialization.XmlAttribute("Size11")> Public Size11 As String
            <System.Xml.Serialization.XmlAttribute("Size12")> Public Size12 As String
            <System.Xml.Serialization.XmlAttribute("Size13")> Public Size13 As String
            <System.Xml.Serialization.XmlAttribute("Size14")> Public Size14 As String
            <System.Xml.Serialization.XmlAttribute("Size15")> Public Size15 As String
            <System.Xml.Serialization.XmlAttribute("Size16")> Public Size16 As String
            <System.Xml.Serialization.XmlAttribute("Size17")> Public Size17 As String
            <System.Xml.Serialization.XmlAttribute("Size18")> Public Size18 As String
            <System.Xml.Serialization.XmlAttribute("Size19")> Public Size19 As String
            <System.Xml.Serialization.XmlAttribute("Size20")> Public Size20 As String
            <System.Xml.Serialization.XmlAttribute("Size21")> Public Size21 As String
            <System.Xml.Serialization.XmlAttribute("Size22")> Public Size22 As String
            <System.Xml.Serialization.XmlAttribute("Size23")> Public Size23 As String
            <System.Xml.Serialization.XmlAttribute("Size24")> Public Size24 As String
        End Class

        ''' <summary>
        ''' Holds 24 numbered percentages, Passing_Sieve1 to Passing_Sieve24, as text. A file with
        ''' fewer values leaves the higher-numbered fields as Nothing.
        ''' </summary>
        Public Class PercentageData
            <System.Xml.Serialization.XmlAttribute("Passing_Sieve1")> Public Passing_Sieve1 As String
            <System.Xml.Serialization.XmlAttribute("Passing_Sieve2")> Public Passing_Sieve2 As String
            <System.Xml.Serialization.XmlAttribute("Passing_Sieve3")> Public Passing_Sieve3 As String
            <System.Xml.Serialization.XmlAttribute("Passing_Sieve4")> Public Passing_Sieve4 As String
            <System.Xml.Serialization.XmlAttribute("Passing_Sieve5")> Public Passing_Sieve5 As String
            <System.Xml.Serialization.XmlAttribute("Passing_Sieve6")> Public Passing_Sieve6 As String
            <System.Xml.Serialization.XmlAttribute("Passing_Sieve7")> Public Passing_Sieve7 As String
            <System.Xml.Serialization.XmlAttribute("Passing_Sieve8")> Public Passing_Sieve8 As String
            <System.Xml.Serialization.XmlAttribute("Passing_Sieve9")> Public Passing_Sieve9 As String
            <System.Xml.Serialization.XmlAttribute("Passing_Sieve10")> Public Passing_Sieve10 As String
            <System.Xml.Serialization.XmlAttribute("Passing_Sieve11")> Public Passing_Sieve11 As String
            <System.Xml.Serialization.XmlAttribute("Passing_Sieve12")> Public Passing_Sieve12 As String
            <System.Xml.Serialization.XmlAttribute("Passing_Sieve13")> Public Passing_Sieve13 As String
            <System.Xml.Serialization.XmlAttribute("Passing_Sieve14")> Public Passing_Sieve14 As String
            <System.Xml.Serialization.XmlAttribute("Passing_Sieve15")> Public Passing_Sieve15 As String
            <System.Xml.Serialization.XmlAttribute("Passing_Sieve16")> Public Passing_Sieve16 As String
            <System.Xml.Serialization.XmlAttribute("Passing_Sieve17")> Public Passing_Sieve17 As String
            <System.Xml.Serialization.XmlAttribute("Passing_Sieve18")> Public Passing_Sieve18 As String
            <System.Xml.Serialization.XmlAttribute("Passing_Sieve19")> Public Passing_Sieve19 As String
            <System.Xml.Serialization.XmlAttribute("Passing_Sieve20")> Public Passing_Sieve20 As String
            <System.Xml.Serialization.XmlAttribute("Passing_Sieve21")> Public Passing_Sieve21 As String
            <System.Xml.Serialization.XmlAttribute("Passing_Sieve22")> Public Passing_Sieve22 As String
            <System.Xml.Serialization.XmlAttribute("Passing_Sieve23")> Public Passing_Sieve23 As String
            <System.Xml.Serialization.XmlAttribute("Passing_Sieve24")> Public Passing_Sieve24 As String
        End Class

        ''' <summary>
        ''' Maps one PMT element: run settings, result attributes and repeated PMT_Data points.
        ''' </summary>
        Public Class PMTEntries
            <System.Xml.Serialization.XmlAttribute("SI_Unit")> Public SI_Unit As String
            <System.Xml.Serialization.XmlAttribute("Test_Date")> Public Test_Date As String
            <System.Xml.Serialization.XmlAttribute("Report_Date")> Public Report_Date As String
            <System.Xml.Serialization.XmlAttribute("PMT_Type")> Public PMT_Type As String
            <System.Xml.Serialization.XmlAttribute("Test_Depth")> Public Test_Depth As String
            <System.Xml.Serialization.XmlAttribute("Company")> Public Company As String
            <System.Xml.Serialization.XmlAttribute("Comment")> Public Comment As String
            <System.Xml.Serialization.XmlAttribute("Modulus")> Public Modulus As String
            <System.Xml.Serialization.XmlAttribute("At_Rest")> Public At_Rest As String
            <System.Xml.Serialization.XmlAttribute("Limit_pl")> Public Limit_pl As String
            <System.Xml.Serialization.XmlAttribute("Net_Limit")> Public Net_Limit As String
            <System.Xml.Serialization.XmlAttribute("Description")> Public Description As String
            <System.Xml.Serialization.XmlAttribute("Submit_By")> Public Submit_By As String
            <System.Xml.Serialization.XmlAttribute("Submit_Date")> Public Submit_Date As String
            <System.Xml.Serialization.XmlAttribute("PayItemNo")> Public PayItemNo As String
            ''' <summary>
            ''' Points are read in file order and stay Nothing when there are none.
            ''' </summary>
            <System.Xml.Serialization.XmlElement("PMT_Data")> Public PMT_Data() As GML.PMTData

        End Class
        ''' <summary>
        ''' One Volume and Pressure reading with an optional note, all as text.
        ''' </summary>
        Public Class PMTData
            <System.Xml.Serialization.XmlAttribute("Volume")> Public Volume As String
            <System.Xml.Serialization.XmlAttribute("Pressure")> Public Pressure As String
            <System.Xml.Serialization.XmlAttribute("Note")> Public Note As String
        End Class

        ''' <summary>
        ''' Maps one VST element: header attributes and repeated VST_Data readings.
        ''' </summary>
        Public Class VSTEntries
            <System.Xml.Serialization.XmlAttribute("Company")> Public Company As String
            <System.Xml.Serialization.XmlAttribute("SI_Unit")> Public SI_Unit As String
            <System.Xml.Serialization.XmlAttribute("Test_Date")> Public Test_Date As String
            <System.Xml.Serialization.XmlAttribute("Report_Date")> Public Report_Date As String
            <System.Xml.Serialization.XmlAttribute("VST_Type")> Public VST_Type As String
            <System.Xml.Serialization.XmlAttribute("Comment")> Public Comment As String
            <System.Xml.Serialization.XmlAttribute("Submit_By")> Public Submit_By As String
            <System.Xml.Serialization.XmlAttribute("Submit_Date")> Public Submit_Date As String
            <System.Xml.Serialization.XmlAttribute("PayItemNo")> Public PayItemNo As String
            <System.Xml.Serialization.XmlElement("VST_Data")> Public VST_Data() As GML.VSTData
        End Class
        ''' <summary>
        ''' One reading at a depth. The short names Su, Sr and Muy are matched exactly as written.
        ''' </summary>
        Public Class VSTData
            <System.Xml.Serialization.XmlAttribute("Depth")> Public Depth As String
            <System.Xml.Serialization.XmlAttribute("Su")> Public Su As String
            <System.Xml.Serialization.XmlAttribute("Sr")> Public Sr As String
            <System.Xml.Serialization.XmlAttribute("Muy")> Public Muy As String
            <System.Xml.Serialization.XmlAttribute("Note")> Public Note As String
        End Class

        ''' <summary>
        ''' Maps one DMT element. It holds a single Zero_Reading block and repeated DMT_Data rows.
        ''' </summary>
        Public Class DMTEntries
            <System.Xml.Serialization.XmlAttribute("SI_Unit")> Public SI_Unit As String
            <System.Xml.Serialization.XmlAttribute("Test_Date")> Public Test_Date As String
            <System.Xml.Serialization.XmlAttribute("Report_Date")> Public Report_Date As String
            <System.Xml.Serialization.XmlAttribute("Comment")> Public Comment As String
            <System.Xml.Serialization.XmlAttribute("Company")> Public Company As String
            <System.Xml.Serialization.XmlAttribute("Submit_By")> Public Submit_By As String
            <System.Xml.Serialization.XmlAttribute("Submit_Date")> Public Submit_Date As String
            <System.Xml.Serialization.XmlAttribute("PayItemNo")> Public PayItemNo As String
            ''' <summary>
            ''' A single wrapper element that holds its own list. Reaching zero readings takes two
            ''' Nothing checks: this field, then its Zero_Data array.
            ''' </summary>
            <System.Xml.Serialization.XmlElement("Zero_Reading")> Public Zero_Reading As GML.ZeroReadingEntries
            <System.Xml.Serialization.XmlElement("DMT_Data")> Public DMT_Data() As GML.DMTData
        End Class

        ''' <summary>
        ''' Holds only the repeated Zero_Data children and has no attributes of its own.
        ''' </summary>
        Public Class ZeroReadingEntries
            ''' <summary>
            ''' Nothing when the wrapper element is present but empty.
            ''' </summary>
            <System.Xml.Serialization.XmlElement("Zero_Data")> Public Zero_Data() As GML.ZeroData
        End Class

        ''' <summary>
        ''' One zero reading at a depth, with its values kept as text under their exact short names.
        ''' </summary>
        Public Class ZeroData
            <System.Xml.Serialization.XmlAttribute("Depth")> Public Depth As String
            <System.Xml.Serialization.XmlAttribute("DA")> Public DA As String
            <System.Xml.Serialization.XmlAttribute("DB")> Public DB As String
            <System.Xml.Serialization.XmlAttribute("Zm")> Public Zm As String
        End Class

        ''' <summary>
        ''' One DMT row. The single-letter names are XML attribute names matched exactly, and their
        ''' values are text.
        ''' </summary>
        Public Class DMTData
            <System.Xml.Serialization.XmlAttribute("Elev")> Public Elev As String
            <System.Xml.Serialization.XmlAttribute("Depth")> Public Depth As String
            <System.Xml.Serialization.XmlAttribute("Thrust")> Public Thrust As String
            <System.Xml.Serialization.XmlAttribute("A")> Public A As String
            <System.Xml.Serialization.XmlAttribute("B")> Public B As String
            <System.Xml.Serialization.XmlAttribute("C")> Public C As String
            <System.Xml.Serialization.XmlAttribute("Note")> Public Note As String
        End Class
        ''' <summary>
        ''' Maps one Bridge element: identity, location, parties, report file names, repeated Pier
        ''' children and one Begin_Project point.
        ''' </summary>
        Public Class Bridge
            <System.Xml.Serialization.XmlAttribute("Bridge_Number")> Public Bridge_Number As String
            <System.Xml.Serialization.XmlAttribute("Bridge_Name")> Public Bridge_Name As String
            <System.Xml.Serialization.XmlAttribute("Financial_Number")> Public Financial_Number As String
            <System.Xml.Serialization.XmlAttribute("County")> Public County As String
            <System.Xml.Serialization.XmlAttribute("State")> Public State As String
            <System.Xml.Serialization.XmlAttribute("Location")> Public Location As String
            ''' <summary>
            ''' The B_ prefix is part of the XML names here, unlike the plain Latitude and Longitude
            ''' names on BeginProject, Pile and Shaft.
            ''' </summary>
            <System.Xml.Serialization.XmlAttribute("B_Latitude")> Public B_Latitude As String
            <System.Xml.Serialization.XmlAttribute("B_Longitude")> Public B_Longitude As String
            <System.Xml.Serialization.XmlAttribute("B_Station")> Public B_Station As String
            <System.Xml.Serialization.XmlAttribute("B_Offset")> Public B_Offset As String
            <System.Xml.Serialization.XmlAttribute("Comment")> Public Comment As String
            <System.Xml.Serialization.XmlAttribute("Client")> Public Client As String
            <System.Xml.Serialization.XmlAttribute("Consultant")> Public Consultant As String
            <System.Xml.Serialization.XmlAttribute("Contractor")> Public Contractor As String
            <System.Xml.Serialization.XmlAttribute("Geo_Subcontractor")> Public Geo_Subcontractor As String
            <System.Xml.Serialization.XmlAttribute("Pile_Test_Company")> Public Pile_Test_Company As String
            <System.Xml.Serialization.XmlAttribute("Submit_By")> Public Submit_By As String
            <System.Xml.Serialization.XmlAttribute("Submit_Date")> Public Submit_Date As String
            ''' <summary>
            ''' The three report file-name attributes use the same names as on Project, but each
            ''' class reads its own copy.
            ''' </summary>
            <System.Xml.Serialization.XmlAttribute("ReportPublicly_FileName")> Public ReportPublicly_FileName As String
            <System.Xml.Serialization.XmlAttribute("ReportGUID_FileName")> Public ReportGUID_FileName As String
            <System.Xml.Serialization.XmlAttribute("ReportFileName")> Public ReportFileName As String
            ''' <summary>
            ''' Piers come in file order and stay Nothing when the bridge has none.
            ''' </summary>
            <System.Xml.Serialization.XmlElement("Pier")> Public PierEntries() As GML.Pier
            ''' <summary>
            ''' A single optional child, Nothing when the element is missing.
            ''' </summary>
            <System.Xml.Serialization.XmlElement("Begin_Project")> Public Begin_Project As GML.BeginProject
        End Class

        ''' <summary>
        ''' Four position attributes for the Begin_Project element, stored as text.
        ''' </summary>
        Public Class BeginProject
            <System.Xml.Serialization.XmlAttribute("Latitude")> Public Latitude As String
            <System.Xml.Serialization.XmlAttribute("Longitude")> Public Longitude As String
            <System.Xml.Serialization.XmlAttribute("Station")> Public Station As String
            <System.Xml.Serialization.XmlAttribute("Offset")> Public Offset As String
        End Class

        ''' <summary>
        ''' Maps one Pier, which can hold both Pile and Shaft children at once.
        ''' </summary>
        Public Class Pier
            <System.Xml.Serialization.XmlAttribute("Pier_Name")> Public Pier_Name As String
            <System.Xml.Serialization.XmlAttribute("Submit_By")> Public Submit_By As String
            <System.Xml.Serialization.XmlAttribute("Submit_Date")> Public Submit_Date As String
            ''' <summary>
            ''' Pile and Shaft are read into separate arrays. A pier with only shafts has
            ''' PileEntries as Nothing, and the reverse also holds.
            ''' </summary>
            <System.Xml.Serialization.XmlElement("Pile")> Public PileEntries() As GML.Pile
            <System.Xml.Serialization.XmlElement("Shaft")> Public ShaftEntries() As GML.Shaft
        End Class

        ''' <summary>
        ''' Maps one Pile with its geometry, placement, installation details, workflow attributes
        ''' and one optional capacity block.
        ''' </summary>
        Public Class Pile
            <System.Xml.Serialization.XmlAttribute("Pile_Name")> Public Pile_Name As String
            <System.Xml.Serialization.XmlAttribute("SI_Unit")> Public SI_Unit As String
            <System.Xml.Serialization.XmlAttribute("x_Coordinate")> Public x_Coordinate As String
            <System.Xml.Serialization.XmlAttribute("y_Coordinate")> Public y_Coordinate As String
            <System.Xml.Serialization.XmlAttribute("Dia_or_B")> Public Dia_or_B As String
            <System.Xml.Serialization.XmlAttribute("Material_Cross_Area")> Public Material_Cross_Area As String
            <System.Xml.Serialization.XmlAttribute("Pile_E")> Public Pile_E As String
            <System.Xml.Serialization.XmlAttribute("T_Length")> Public T_Length As String
            <System.Xml.Serialization.XmlAttribute("Tip_Elev")> Public Tip_Elev As String
            <System.Xml.Serialization.XmlAttribute("As_Built")> Public As_Built As String
            <System.Xml.Serialization.XmlAttribute("Pile_Type")> Public Pile_Type As String
            <System.Xml.Serialization.XmlAttribute("Description")> Public Description As String
            <System.Xml.Serialization.XmlAttribute("Latitude")> Public Latitude As String
            <System.Xml.Serialization.XmlAttribute("Longitude")> Public Longitude As String
            <System.Xml.Serialization.XmlAttribute("Station")> Public Station As String
            <System.Xml.Serialization.XmlAttribute("Offset")> Public Offset As String
            ''' <summary>
            ''' ProjectID is stored on the pile independently of Project.Project_Number, and nothing
            ''' here checks that they match.
            ''' </summary>
            <System.Xml.Serialization.XmlAttribute("ProjectID")> Public ProjectID As String
            <System.Xml.Serialization.XmlAttribute("Embed_Length")> Public Embed_Length As String
            <System.Xml.Serialization.XmlAttribute("GWT")> Public GWT As String
            <System.Xml.Serialization.XmlAttribute("Ground_Elev")> Public Ground_Elev As String
            <System.Xml.Serialization.XmlAttribute("Scour_Elev")> Public Scour_Elev As String
            <System.Xml.Serialization.XmlAttribute("Excavation_Elev")> Public Excavation_Elev As String
            <System.Xml.Serialization.XmlAttribute("Driving_Elev_Code")> Public Driving_Elev_Code As String
            ''' <summary>
            ''' Void is kept as raw text, like every other attribute.
            ''' </summary>
            <System.Xml.Serialization.XmlAttribute("Void")> Public Void As String
            <System.Xml.Serialization.XmlAttribute("Thick")> Public Thick As String
            <System.Xml.Serialization.XmlAttribute("N_Slices")> Public N_Slices As String
            <System.Xml.Serialization.XmlAttribute("Prebored_Depth")> Public Prebored_Depth As String
            <System.Xml.Serialization.XmlAttribute("Auger_Dia")> Public Auger_Dia As String
            <System.Xml.Serialization.XmlAttribute("Jetting_Depth")> Public Jetting_Depth As String
            <System.Xml.Serialization.XmlAttribute("Batter_Ratio")> Public Batter_Ratio As String
            <System.Xml.Serialization.XmlAttribute("Concrete_str")> Public Concrete_str As String
            <System.Xml.Serialization.XmlAttribute("Pile_Cross_Area")> Public Pile_Cross_Area As String
            <System.Xml.Serialization.XmlAttribute("Material_Weight")> Public Material_Weight As String
            <System.Xml.Serialization.XmlAttribute("N_Strands")> Public N_Strands As String
            <System.Xml.Serialization.XmlAttribute("Bar_Area")> Public Bar_Area As String
            <System.Xml.Serialization.XmlAttribute("Prestressed")> Public Prestressed As String
            <System.Xml.Serialization.XmlAttribute("TestPile")> Public TestPile As String
            <System.Xml.Serialization.XmlAttribute("ConstrHandbook")> Public ConstrHandbook As String
            <System.Xml.Serialization.XmlAttribute("Template_Elev")> Public Template_Elev As String
            <System.Xml.Serialization.XmlAttribute("Pile_Size")> Public Pile_Size As String
            <System.Xml.Serialization.XmlAttribute("Data_Locked")> Public Data_Locked As String
            <System.Xml.Serialization.XmlAttribute("Submit_By")> Public Submit_By As String
            <System.Xml.Serialization.XmlAttribute("Submit_Date")> Public Submit_Date As String
            <System.Xml.Serialization.XmlAttribute("Submit_Lock")> Public Submit_Lock As String
            <System.Xml.Serialization.XmlAttribute("Review_By")> Public Review_By As String
            <System.Xml.Serialization.XmlAttribute("Review_Date")> Public Review_Date As String
            <System.Xml.Serialization.XmlAttribute("Review_Approve")> Public Review_Approve As String
            <System.Xml.Serialization.XmlAttribute("District_By")> Public District_By As String
            <System.Xml.Serialization.XmlAttribute("District_Date")> Public District_Date As String
            <System.Xml.Serialization.XmlAttribute("District_Approve")> Public District_Approve As String
            <System.Xml.Serialization.XmlAttribute("DOT_Approve")> Public DOT_Approve As String
            <System.Xml.Serialization.XmlAttribute("DOT_By")> Public DOT_By As String
            <System.Xml.Serialization.XmlAttribute("DOT_Date")> Public DOT_Date As String
            ''' <summary>
            ''' The field is spelled Pile_Capcity while the element is "Pile_Capacity"; only the
            ''' string is matched against the file.
            ''' </summary>
            <System.Xml.Serialization.XmlElement("Pile_Capacity")> Public Pile_Capcity As GML.PileCapacity
        End Class

        ''' <summary>
        ''' Maps a Pile_Capacity block, with results and methods as attributes and repeated
        ''' Soil_Data layers.
        ''' </summary>
        Public Class PileCapacity
            <System.Xml.Serialization.XmlAttribute("Company")> Public Company As String
            ''' <summary>
            ''' Hole_Name is plain text, and nothing here links it to a loaded Hole object.
            ''' </summary>
            <System.Xml.Serialization.XmlAttribute("Hole_Name")> Public Hole_Name As String
            <System.Xml.Serialization.XmlAttribute("Project_Number")> Public Project_Number As String
            <System.Xml.Serialization.XmlAttribute("V_Method")> Public V_Method As String
            <System.Xml.Serialization.XmlAttribute("Tip_Resistance")> Public Tip_Resistance As String
            <System.Xml.Serialization.XmlAttribute("V_Ultimate_Capacity")> Public V_Ultimate_Capacity As String
            <System.Xml.Serialization.XmlAttribute("L_Method")> Public L_Method As String
            ''' <summary>
            ''' The field is spelled Davisson_Capcity while the attribute is "Davisson_Capacity";
            ''' ShaftCapacity maps the same attribute into a field spelled correctly.
            ''' </summary>
            <System.Xml.Serialization.XmlAttribute("Davisson_Capacity")> Public Davisson_Capcity As String
            <System.Xml.Serialization.XmlAttribute("V_Design_Capacity")> Public V_Design_Capacity As String
            <System.Xml.Serialization.XmlAttribute("L_Ultimate_Capacity")> Public L_Ultimate_Capacity As String
            <System.Xml.Serialization.XmlAttribute("L_Design_Capacity")> Public L_Design_Capacity As String
            <System.Xml.Serialization.XmlAttribute("Submit_By")> Public Submit_By As String
            <System.Xml.Serialization.XmlAttribute("Submit_Date")> Public Submit_Date As String
            ''' <summary>
            ''' The XML name contains a hyphen, which cannot appear in a Visual Basic identifier, so
            ''' the field uses an underscore while the attribute string keeps "FB-Deep".
            ''' </summary>
            <System.Xml.Serialization.XmlAttribute("FB-Deep")> Public FB_Deep As String
            ''' <summary>
            ''' Layers come in file order and stay Nothing when there are none.
            ''' </summary>
            <System.Xml.Serialization.XmlElement("Soil_Data")> Public Soil_Data() As GML.SoilData
        End Class

        ''' <summary>
        ''' One soil layer, shared by PileCapacity and ShaftCapacity, so a change here changes both
        ''' formats.
        ''' </summary>
        Public Class SoilData
            ''' <summary>
            ''' Depth is text, so layers are not sorted or checked for gaps; two layers with the
            ''' same depth are both kept.
            ''' </summary>
            <System.Xml.Serialization.XmlAttribute("Depth")> Public Depth As String
            <System.Xml.Serialization.XmlAttribute("Soil_Type")> Public Soil_Type As String
            <System.Xml.Serialization.XmlAttribute("N")> Public N As String
            <System.Xml.Serialization.XmlAttribute("Total_Unit_Weight")> Public Total_Unit_Weight As String
            <System.Xml.Serialization.XmlAttribute("Su")> Public Su As String
            <System.Xml.Serialization.XmlAttribute("qu")> Public qu As String
            <System.Xml.Serialization.XmlAttribute("qt")> Public qt As String
            <System.Xml.Serialization.XmlAttribute("qb")> Public qb As String
            <System.Xml.Serialization.XmlAttribute("Em")> Public Em As String
            <System.Xml.Serialization.XmlAttribute("RQD_Reduction")> Public RQD_Reduction As String
            <System.Xml.Serialization.XmlAttribute("Socket_Roughness")> Public Socket_Roughness As String
            <System.Xml.Serialization.XmlAttribute("Rock_Recovery")> Public Rock_Recovery As String
        End Class

        ''' <summary>
        ''' Maps one Shaft. It is close to Pile but has its own names, such as Shaft_Name, bell and
        ''' concrete fields and TestShaft, and no workflow attributes.
        ''' </summary>
        Public Class Shaft
            <System.Xml.Serialization.XmlAttribute("SI_Unit")> Public SI_Unit As String
            <System.Xml.Serialization.XmlAttribute("Dia_or_B")> Public Dia_or_B As String
            <System.Xml.Serialization.XmlAttribute("Material_Cross_Area")> Public Material_Cross_Area As String
            <System.Xml.Serialization.XmlAttribute("T_Length")> Public T_Length As String
            <System.Xml.Serialization.XmlAttribute("Tip_Elev")> Public Tip_Elev As String
            <System.Xml.Serialization.XmlAttribute("As_Built")> Public As_Built As String
            <System.Xml.Serialization.XmlAttribute("Shaft_Name")> Public Shaft_Name As String
            <System.Xml.Serialization.XmlAttribute("Latitude")> Public Latitude As String
            <System.Xml.Serialization.XmlAttribute("Longitude")> Public Longitude As String
            <System.Xml.Serialization.XmlAttribute("Station")> Public Station As String
            <System.Xml.Serialization.XmlAttribute("Offset")> Public Offset As String
            <System.Xml.Serialization.XmlAttribute("x_Coordinate")> Public x_Coordinate As String
            <System.Xml.Serialization.XmlAttribute("y_Coordinate")> Public y_Coordinate As String
            <System.Xml.Serialization.XmlAttribute("Comment")> Public Comment As String
            <System.Xml.Serialization.XmlAttribute("Pile_Type")> Public Pile_Type As String
            <System.Xml.Serialization.XmlAttribute("Embed_Length")> Public Embed_Length As String
            <System.Xml.Serialization.XmlAttribute("GWT")> Public GWT As String
            <System.Xml.Serialization.XmlAttribute("Ground_Elev")> Public Ground_Elev As String
            <System.Xml.Serialization.XmlAttribute("Scour_Elev")> Public Scour_Elev As String
            ''' <summary>
            ''' Rock_Socket and the bell fields are separate strings, and no rule here ties them
            ''' together.
            ''' </summary>
            <System.Xml.Serialization.XmlAttribute("Rock_Socket")> Public Rock_Socket As String
            <System.Xml.Serialization.XmlAttribute("Bell_Dia")> Public Bell_Dia As String
            <System.Xml.Serialization.XmlAttribute("Bell_L")> Public Bell_L As String
            <System.Xml.Serialization.XmlAttribute("Pile_E")> Public Pile_E As String
            <System.Xml.Serialization.XmlAttribute("Concrete_fc")> Public Concrete_fc As String
            <System.Xml.Serialization.XmlAttribute("Concrete_Slump")> Public Concrete_Slump As String
            <System.Xml.Serialization.XmlAttribute("Submit_By")> Public Submit_By As String
            <System.Xml.Serialization.XmlAttribute("Submit_Date")> Public Submit_Date As String
            <System.Xml.Serialization.XmlAttribute("TestShaft")> Public TestShaft As String
            <System.Xml.Serialization.XmlAttribute("ConstrHandbook")> Public ConstrHandbook As String
            ''' <summary>
            ''' A single optional capacity block, Nothing when the element is missing.
            ''' </summary>
            <System.Xml.Serialization.XmlElement("Shaft_Capacity")> Public Shaft_Capacity As GML.ShaftCapacity
        End Class

        ''' <summary>
        ''' Maps a Shaft_Capacity block. It matches PileCapacity except for three attributes:
        ''' Boring_Name in place of Hole_Name, an added Side_Resistance, and L_Ultimate in place of
        ''' L_Ultimate_Capacity.
        ''' </summary>
        Public Class ShaftCapacity
            <System.Xml.Serialization.XmlAttribute("Company")> Public Company As String
            ''' <summary>
            ''' Note the XML name is "Boring_Name" here and "Hole_Name" in PileCapacity; code
            ''' reading both must use the right field for each.
            ''' </summary>
            <System.Xml.Serialization.XmlAttribute("Boring_Name")> Public Boring_Name As String
            <System.Xml.Serialization.XmlAttribute("Project_Number")> Public Project_Number As String
            <System.Xml.Serialization.XmlAttribute("V_Method")> Public V_Method As String
            <System.Xml.Serialization.XmlAttribute("Tip_Resistance")> Public Tip_Resistance As String
            <System.Xml.Serialization.XmlAttribute("Side_Resistance")> Public Side_Resistance As String
            <System.Xml.Serialization.XmlAttribute("V_Ultimate_Capacity")> Public V_Ultimate_Capacity As String
            <System.Xml.Serialization.XmlAttribute("L_Method")> Public L_Method As String
            <System.Xml.Serialization.XmlAttribute("Davisson_Capacity")> Public Davisson_Capacity As String
            <System.Xml.Serialization.XmlAttribute("V_Design_Capacity")> Public V_Design_Capacity As String
            ''' <summary>
            ''' Note this attribute is "L_Ultimate", without the _Capacity suffix used on the pile
            ''' side.
            ''' </summary>
            <System.Xml.Serialization.XmlAttribute("L_Ultimate")> Public L_Ultimate As String
            <System.Xml.Serialization.XmlAttribute("L_Design_Capacity")> Public L_Design_Capacity As String
            <System.Xml.Serialization.XmlAttribute("Submit_By")> Public Submit_By As String
            <System.Xml.Serialization.XmlAttribute("Submit_Date")> Public Submit_Date As String
            ''' <summary>
            ''' As in PileCapacity, the hyphenated XML name is kept in the string while the field
            ''' uses an underscore.
            ''' </summary>
            <System.Xml.Serialization.XmlAttribute("FB-Deep")> Public FB_Deep As String
            ''' <summary>
            ''' Uses the same SoilData layer type as piles, read in file order and Nothing when
            ''' absent.
            ''' </summary>
            <System.Xml.Serialization.XmlElement("Soil_Data")> Public Soil_Data() As GML.SoilData

        End Class

    End Class


End Namespace
