' Reads a conversion-rules workbook with the Open XML SDK and turns five of its worksheets into
' in-memory lists of SS2-to-SS3 mappings, then answers lookups against those lists.
' LoadConversionRules opens the file read-only, and ExtractConversionRules finds each sheet by its
' exact tab name. One loader per sheet then clears its list and refills it row by row, padding
' gaps so that list position follows sheet row. Each get method puts the search text in a private
' field, tests membership with this class as a case-insensitive comparer, then runs List.Find with
' a predicate that reads that same field. Point names go through PrepareForSearch both when loaded
' and when searched, so the two forms line up.
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet

''' <summary>
''' The class is its own equality comparer for all five record types. Each comparer matches on one
''' key only, the SS2 name or the point name, trimmed and upper-cased, so ' curb' and 'CURB' compare
''' equal.
''' </summary>
Public Class classConversionRules
    Implements System.Collections.Generic.IEqualityComparer(Of classPointStyleFeatureDefinition)
    Implements System.Collections.Generic.IEqualityComparer(Of classDefaultStyleConstraintName)
    Implements System.Collections.Generic.IEqualityComparer(Of classDefaultMaterial)
    Implements System.Collections.Generic.IEqualityComparer(Of classDefaultStyle)
    Implements System.Collections.Generic.IEqualityComparer(Of classDefaultTargetName)
    Implements IDisposable

    ''' <summary>
    ''' Column positions in the Default Material sheet: column A (index 0) holds the SS2 material
    ''' and column B (index 1) the SS3 material. The loader uses these values as indexes into its
    ''' cell-text array.
    ''' </summary>
    Enum CMParms
        FDOTSS2Material = 0
        FDOTSS3Material
    End Enum

    '   In the worksheet for defaultStyleConstraintName there are only
    '   two columns: SS2 name and SS3 name; the positions are the same as the order of the enumeration
    Enum DSCParms
        FDOTSS2StyleConstraintName = 0
        FDOTSS3StyleConstraintName = 1
    End Enum

    '   In the worksheet for DefaultStyle there are only
    '   two columns: SS2 name and SS3 name; the positions are the same as the order of the enumeration
    Enum DSParms
        FDOTSS2Style = 0
        FDOTSS3Style = 1
    End Enum

    '   In the worksheet for defaultTargetName there are only
    '   two columns: SS2 name and SS3 name; the positions are the same as the order of the enumeration
    Private  Enum DTParms
        FDOTSS2TargetName = 0
        FDOTSS3TargetName = 1
    End Enum

    '   In the worksheet for pointstylefeaturedefinition there are
    '   three columns: Point Name, Drafting Standard, and Feature Definition; the positions are the same
    '   as the order of the enumeration
    Enum PSParms
        PointName = 0
        DraftingStandard
        FeatureDefinition
    End Enum

    ''' <summary>
    ''' One backing list per worksheet. Each loader clears and refills its own list, and Dispose
    ''' clears and releases them all.
    ''' </summary>
    Private pvtDefaultTargetNames As New List(Of classDefaultTargetName)
    Private pvtDefaultMaterials As New List(Of classDefaultMaterial)
    Private pvtPointStyleFeatureDefinitions As New List(Of classPointStyleFeatureDefinition)
    Private pvtDefaultStyles As New List(Of classDefaultStyle)
    Private pvtDefaultStyleConstraintNames As New List(Of classDefaultStyleConstraintName)

    ''' <summary>
    ''' These fields carry the search text from each get method to its Find predicate. List.Find
    ''' predicates take a single item argument, so the target must be stored here before Find runs.
    ''' All calls on one instance share these fields.
    ''' </summary>
    Private FindDefaultTargetName As String = ""
    Private FindConstraintName As String = ""
    Private FindPointName As String = ""
    Private FindDefaultStyle As String = ""
    Private FindMaterialName As String = ""


    ''' <summary>
    ''' The getter returns the live list, not a copy, so a caller's additions or removals are seen
    ''' by later lookups. The setter replaces the list outright, and a later LoadConversionRules
    ''' clears whichever list is assigned at that time.
    ''' </summary>
    Public Property DefaultTargetNames As List(Of classDefaultTargetName)
        Get
            Return pvtDefaultTargetNames
        End Get
        Set(value As List(Of classDefaultTargetName))
            pvtDefaultTargetNames = value
        End Set
    End Property

    Public Property DefaultMaterials As List(Of classDefaultMaterial)
        Get
            Return pvtDefaultMaterials
        End Get
        Set(value As List(Of classDefaultMaterial))
            pvtDefaultMaterials = value
        End Set
    End Property

    Public Property PointStyleFeatureDefinitions As List(Of classPointStyleFeatureDefinition)
        Get
            Return pvtPointStyleFeatureDefinitions
        End Get
        Set(value As List(Of classPointStyleFeatureDefinition))
            pvtPointStyleFeatureDefinitions = value
        End Set
    End Property


    Public Property DefaultStyles As List(Of classDefaultStyle)
        Get
            Return pvtDefaultStyles
        End Get
        Set(value As List(Of classDefaultStyle))
            pvtDefaultStyles = value
        End Set
    End Property


    Public Property DefaultStyleConstraintNames As List(Of classDefaultStyleConstraintName)
        Get
            Return pvtDefaultStyleConstraintNames
        End Get
        Set(value As List(Of classDefaultStyleConstraintName))
            pvtDefaultStyleConstraintNames = value
        End Set
    End Property


    ''' <summary>
    ''' Point definitions compare by point name alone, trimmed and upper-cased. The drafting
    ''' standard and feature definition play no part.
    ''' </summary>
    Public Overloads Function Equals(x As classPointStyleFeatureDefinition, y As classPointStyleFeatureDefinition) As Boolean Implements System.Collections.Generic.IEqualityComparer(Of classPointStyleFeatureDefinition).Equals
        Return Trim(x.PointName).ToUpper = Trim(y.PointName).ToUpper
    End Function

    ''' <summary>
    ''' Returns -1 for every item, so any hash-based use of this comparer is decided entirely by
    ''' Equals. The lookups here go through Contains with a comparer, which calls Equals on each
    ''' item in turn.
    ''' </summary>
    Public Overloads Function GetHashCode(obj As classPointStyleFeatureDefinition) As Integer Implements System.Collections.Generic.IEqualityComparer(Of classPointStyleFeatureDefinition).GetHashCode
        Return -1
    End Function

    ''' <summary>
    ''' Constraint records match on the SS2 constraint name only. The SS3 name is ignored.
    ''' </summary>
    Public Overloads Function Equals2(x As classDefaultStyleConstraintName, y As classDefaultStyleConstraintName) As Boolean Implements System.Collections.Generic.IEqualityComparer(Of classDefaultStyleConstraintName).Equals
        Return Trim(x.FDOTSS2StyleConstraintName).ToUpper = Trim(y.FDOTSS2StyleConstraintName).ToUpper
    End Function

    Public Overloads Function GetHashCode2(obj As classDefaultStyleConstraintName) As Integer Implements System.Collections.Generic.IEqualityComparer(Of classDefaultStyleConstraintName).GetHashCode
        Return -1
    End Function

    ''' <summary>
    ''' Materials match on the SS2 material name only, with the same trim and upper-case rule.
    ''' </summary>
    Public Overloads Function Equals3(x As classDefaultMaterial, y As classDefaultMaterial) As Boolean Implements System.Collections.Generic.IEqualityComparer(Of classDefaultMaterial).Equals
        Return Trim(x.FDOTSS2Material).ToUpper = Trim(y.FDOTSS2Material).ToUpper
    End Function

    Public Overloads Function GetHashCode3(obj As classDefaultMaterial) As Integer Implements System.Collections.Generic.IEqualityComparer(Of classDefaultMaterial).GetHashCode
        Return -1
    End Function

    Public Overloads Function Equals4(x As classDefaultStyle, y As classDefaultStyle) As Boolean Implements System.Collections.Generic.IEqualityComparer(Of classDefaultStyle).Equals
        Return Trim(x.FDOTSS2Style).ToUpper = Trim(y.FDOTSS2Style).ToUpper
    End Function

    Public Overloads Function GetHashCode4(obj As classDefaultStyle) As Integer Implements System.Collections.Generic.IEqualityComparer(Of classDefaultStyle).GetHashCode
        Return -1
    End Function

    ''' <summary>
    ''' Target-name records match on the SS2 target name only.
    ''' </summary>
    Public Overloads Function Equals5(x As classDefaultTargetName, y As classDefaultTargetName) As Boolean Implements System.Collections.Generic.IEqualityComparer(Of classDefaultTargetName).Equals
        Return Trim(x.FDOTSS2TargetName).ToUpper = Trim(y.FDOTSS2TargetName).ToUpper
    End Function

    Public Overloads Function GetHashCode5(obj As classDefaultTargetName) As Integer Implements System.Collections.Generic.IEqualityComparer(Of classDefaultTargetName).GetHashCode
        Return -1
    End Function

    ''' <summary>
    ''' Returns the whole record whose SS2 target name matches name, ignoring case and outer spaces,
    ''' or Nothing when no record matches. Trim turns Nothing into an empty string, so a Nothing or
    ''' blank name matches the first record with an empty SS2 name, such as a gap-filling
    ''' placeholder.
    ''' </summary>
    Public Function getDefaultTargetName(ByVal name As String) As classDefaultTargetName
        getDefaultTargetName = Nothing

        FindDefaultTargetName = name
        ' Contains runs with Me as comparer, so membership follows Equals5. Find then returns the
        ' first match in list order, so when a sheet repeats an SS2 name the earlier row wins.
        If DefaultTargetNames.Contains(New classDefaultTargetName(FindDefaultTargetName), Me) Then
            getDefaultTargetName = DefaultTargetNames.Find(AddressOf FindDefaultTarget)
        End If
    End Function

    ''' <summary>
    ''' Predicate for List.Find. It compares against the FindDefaultTargetName field rather than a
    ''' parameter, using the same rule as the comparer.
    ''' </summary>
    Private Function FindDefaultTarget(ByVal TargetName As classDefaultTargetName) As Boolean
        Return Trim(TargetName.FDOTSS2TargetName).ToUpper = Trim(FindDefaultTargetName).ToUpper
    End Function

    ''' <summary>
    ''' Looks up a style constraint record by its SS2 name. It follows the same pattern, and has the
    ''' same empty-name behaviour, as getDefaultTargetName.
    ''' </summary>
    Public Function getPointStyleConstraintName(ByVal name As String) As classDefaultStyleConstraintName
        getPointStyleConstraintName = Nothing

        FindConstraintName = name
        If DefaultStyleConstraintNames.Contains(New classDefaultStyleConstraintName(FindConstraintName), Me) Then
            getPointStyleConstraintName = DefaultStyleConstraintNames.Find(AddressOf FindConstraint)
        End If
    End Function

    Private Function FindConstraint(ByVal style As classDefaultStyleConstraintName) As Boolean
        Return Trim(style.FDOTSS2StyleConstraintName).ToUpper = Trim(FindConstraintName).ToUpper
    End Function

    ''' <summary>
    ''' Normalises name with PrepareForSearch before searching, because the PointName values in the
    ''' list were stored through the same function at load time. For example, 'LT_CURB_IN' is
    ''' searched as 'CURB'. Returns Nothing when no point name matches.
    ''' </summary>
    Public Function getPointStyleFeatureDefinition(ByVal name As String) As classPointStyleFeatureDefinition
        getPointStyleFeatureDefinition = Nothing

        FindPointName = PrepareForSearch(name)
        If PointStyleFeatureDefinitions.Contains(New classPointStyleFeatureDefinition(FindPointName), Me) Then
            getPointStyleFeatureDefinition = PointStyleFeatureDefinitions.Find(AddressOf FindPoint)
        End If
    End Function

    ''' <summary>
    ''' Reduces a point name to its core in four steps: trim and upper-case, drop a leading LT_ or
    ''' RT_, cut a run of trailing digits, then drop a trailing _IN or _OUT. For example, '
    ''' lt_curb_in ' becomes 'LT_CURB_IN', then 'CURB_IN', has no digits to cut, and ends as 'CURB'.
    ''' With no declared return type, the function returns an Object holding a String.
    ''' </summary>
    Private Function PrepareForSearch(ByVal name As String)
        Dim i As Integer
        Dim prefix As String
        Dim retVal As String

        Try
            retVal = Trim(name).ToUpper
            '   Expecting a format LT_####_IN_####_OUT so we can trim off "LT_" from the beginning and trim
            '   the _IN_#### or _OUT_#### at the end
            '
            '   Trim off LT_ or RT_ from the beginning
            '
            If retVal.Length > 3 Then
                ' Only names longer than three characters reach this step, so a bare 'LT_' is kept
                ' whole rather than emptied.
                prefix = retVal.Substring(0, 3)
                If (prefix = "LT_") Or (prefix = "RT_") Then
                    retVal = retVal.Substring(3)
                End If

                ' Scans backward from the last character for the first non-digit and cuts
                ' everything after it. For example, 'RT_SHLD_OUT12' becomes 'SHLD_OUT12' after the
                ' prefix step, then 'SHLD_OUT' here. The loop stops at index 1, so the first
                ' character is never tested.
                For i = retVal.Length - 1 To 1 Step -1
                    If retVal(i) < "0" Or retVal(i) > "9" Then
                        retVal = retVal.Substring(0, i + 1)
                        Exit For
                    End If
                Next
            End If
            '
            '   Trim off _IN or _OUT from the end
            '
            If retVal.Length > 4 Then
                ' This step needs more than four characters, so 'A_IN' keeps its suffix while
                ' 'AB_IN' becomes 'AB'. _IN is tested first, and _OUT only when the name does not
                ' end in _IN; 'SHLD_OUT' becomes 'SHLD'.
                prefix = retVal.Substring(retVal.Length - 3)
                If prefix = "_IN" Then
                    retVal = retVal.Substring(0, retVal.Length - 3)
                Else
                    prefix = retVal.Substring(retVal.Length - 4)
                    If prefix = "_OUT" Then
                        retVal = retVal.Substring(0, retVal.Length - 4)
                    End If
                End If
            End If

        Catch
            ' On any exception the input is returned exactly as passed, with its original case and
            ' spacing.
            retVal = name
        End Try

        PrepareForSearch = retVal
    End Function

    ''' <summary>
    ''' Predicate for List.Find. Both sides have already been normalised; the trim and upper-case
    ''' here keep the comparison in step with the comparer.
    ''' </summary>
    Private Function FindPoint(ByVal point As classPointStyleFeatureDefinition) As Boolean
        Return Trim(point.PointName).ToUpper = Trim(FindPointName).ToUpper
    End Function

    ''' <summary>
    ''' Looks up a default style by its SS2 style name, using the same field-then-Find pattern.
    ''' classDefaultStyle has no ToString override, so callers read FDOTSS3Style for the converted
    ''' name.
    ''' </summary>
    Public Function getDefaultStyle(ByVal name As String) As classDefaultStyle
        getDefaultStyle = Nothing

        FindDefaultStyle = name
        If DefaultStyles.Contains(New classDefaultStyle(FindDefaultStyle), Me) Then
            getDefaultStyle = DefaultStyles.Find(AddressOf FindStyle)
        End If
    End Function

    Private Function FindStyle(ByVal style As classDefaultStyle) As Boolean
        Return Trim(style.FDOTSS2Style).ToUpper = Trim(FindDefaultStyle).ToUpper
    End Function

    ''' <summary>
    ''' Looks up a material by its SS2 material name. The returned record's ToString gives the SS3
    ''' material.
    ''' </summary>
    Public Function getComponentMaterial(ByVal name As String) As classDefaultMaterial
        getComponentMaterial = Nothing

        FindMaterialName = name
        If DefaultMaterials.Contains(New classDefaultMaterial(FindMaterialName), Me) Then
            getComponentMaterial = DefaultMaterials.Find(AddressOf FindMaterial)
        End If
    End Function

    Private Function FindMaterial(ByVal material As classDefaultMaterial) As Boolean
        Return Trim(material.FDOTSS2Material).ToUpper = Trim(FindMaterialName).ToUpper
    End Function

    ''' <summary>
    ''' Opens the workbook at AppProps.ConversionRules read-only and extracts all five rule tables.
    ''' The Using block closes the file as soon as extraction ends, which works because every cell
    ''' value has been copied into the lists as a plain string. Calling this again replaces the
    ''' earlier contents of each list.
    ''' </summary>
    Public Sub LoadConversionRules(ByVal AppProps As classAppProperties)

        Using document As SpreadsheetDocument = SpreadsheetDocument.Open(AppProps.ConversionRules, False)
            ExtractConversionRules(document)
        End Using

    End Sub

    ''' <summary>
    ''' The workbook must have a shared string table and all five sheets under these exact tab
    ''' names. First throws InvalidOperationException when a name is absent, and any tables loaded
    ''' before that point stay loaded.
    ''' </summary>
    Private Sub ExtractConversionRules(ByVal doc As SpreadsheetDocument)
        Dim sheets As System.Collections.Generic.IEnumerable(Of Sheet)
        Dim sheet As Sheet
        Dim theWorksheetPart As WorksheetPart


        Dim stringTablePart As SharedStringTablePart
        Dim thestrings As SharedStringTable
        Dim rid As String


        Dim wb As Workbook = doc.WorkbookPart.Workbook

        '   Default Target Names
        sheets =
            wb.Descendants(Of Sheet)().
                Where(Function(s) s.Name = "Default TargetName")
        ' A workbook has a single shared string table for all its sheets, so it is fetched once
        ' and passed to each loader.
        stringTablePart = doc.WorkbookPart.SharedStringTablePart
        thestrings = stringTablePart.SharedStringTable

        ' A Sheet element holds only a relationship id. GetPartById resolves that id to the
        ' worksheet part containing the cell data.
        rid = sheets.First().Id
        theWorksheetPart = DirectCast(doc.WorkbookPart.GetPartById(rid), WorksheetPart)
        LoadDefaultTargetName(theWorksheetPart.Worksheet, thestrings)

        '   Default Materials
        sheets =
            wb.Descendants(Of Sheet)().
                Where(Function(s) s.Name = "Default Material")
        rid = sheets.First().Id
        theWorksheetPart = DirectCast(doc.WorkbookPart.GetPartById(rid), WorksheetPart)
        LoadDefaultMaterial(theWorksheetPart.Worksheet, thestrings)

        '   Point Style-Feature Definitions
        sheets =
            wb.Descendants(Of Sheet)().
                Where(Function(s) s.Name = "Point Style-Feature Definition")

        rid = sheets.First().Id
        theWorksheetPart = DirectCast(doc.WorkbookPart.GetPartById(rid), WorksheetPart)
        LoadPointStyleFeatureDefinition(theWorksheetPart.Worksheet, thestrings)

        '   Default Styles
        sheets =
            wb.Descendants(Of Sheet)().
                Where(Function(s) s.Name = "Default Style")

        rid = sheets.First().Id
        theWorksheetPart = DirectCast(doc.WorkbookPart.GetPartById(rid), WorksheetPart)
        LoadDefaultStyle(theWorksheetPart.Worksheet, thestrings)

        '   Default Style Constraint Names
        sheets =
            wb.Descendants(Of Sheet)().
                Where(Function(s) s.Name = "Default styleConstraintName")

        rid = sheets.First().Id
        theWorksheetPart = DirectCast(doc.WorkbookPart.GetPartById(rid), WorksheetPart)
        LoadDefaultStyleConstraintName(theWorksheetPart.Worksheet, thestrings)
    End Sub

    ''' <summary>
    ''' Fills DefaultTargetNames so that each list index equals the sheet row minus two. Row 1 is a
    ''' header, and rows missing from the sheet data are replaced by empty records.
    ''' </summary>
    Private Sub LoadDefaultTargetName(ByVal worksheet As Worksheet, ByVal sharedstrings As SharedStringTable)
        Dim blankcell As Cell
        Dim rows As System.Collections.Generic.IEnumerable(Of Row)
        Dim blankrow As Integer
        Dim i As Integer
        Dim actualrow As Integer
        Dim celltext(2 - 1) As String
        Dim k As Integer
        Dim cellletter As String
        Dim targetnamerule As classDefaultTargetName
        Dim column As Integer

        '   load the Default TargetName rules from the worksheet
        DefaultTargetNames.Clear()

        '   Get a list of the data rows in the worksheet
        rows = worksheet.Descendants(Of Row)().
            Where(Function(r) r.RowIndex.Value > 1).
            Select(Function(row) row)

        ' Row index of the previous row processed. Starting at 1, the header row, means row 2
        ' needs no padding.
        blankrow = 1
        targetnamerule = New classDefaultTargetName

        For Each row As Row In rows
            ' Gap between this row and the previous one. For example, rows 2, 3 and 6 give gaps of
            ' 1, 1 and 3; the gap of 3 adds two empty records for rows 4 and 5, so row 6 lands at
            ' index 4.
            actualrow = Int(row.RowIndex) - blankrow
            If actualrow > 1 Then
                For i = 1 To actualrow - 1
                    targetnamerule = New classDefaultTargetName
                    ' classDefaultTargetName
                    targetnamerule.FDOTSS2TargetName = ""
                    targetnamerule.FDOTSS3TargetName = ""
                    DefaultTargetNames.Add(targetnamerule)
                Next
            End If
            blankrow = Int(row.RowIndex)
            '   scan the columns in the row
            ReDim celltext(1)
            ' Reset for every row so that a cell missing from this row never inherits text from
            ' the previous row.
            celltext(0) = ""
            celltext(1) = ""
            k = 0
            Do
                ' k counts child elements of the row, not columns. A row with no A cell has its B
                ' cell at position 0, and the letter check below still sends it to the correct
                ' slot. Only the first two elements are looked at.
                blankcell = DirectCast(row.ElementAtOrDefault(k), Cell)
                ' Cells without a data type are skipped. The Open XML format leaves the type off
                ' plain numbers, so numeric entries stay empty strings.
                If blankcell IsNot Nothing AndAlso blankcell.DataType IsNot Nothing Then
                    column = 0
                    ' Only the first character of the cell reference decides the slot. Any other
                    ' letter ends the scan of this row.
                    cellletter = blankcell.CellReference.ToString.Substring(0, 1)
                    Select Case cellletter
                        Case "A"
                            column = DTParms.FDOTSS2TargetName
                        Case "B"
                            column = DTParms.FDOTSS3TargetName
                        Case Else
                            Exit Do
                    End Select
                    ' A shared-string cell stores an index into the shared string table, so the
                    ' text is taken from that entry. Other typed cells hold their text directly in
                    ' CellValue.
                    If blankcell.DataType.Value = CellValues.SharedString Then
                        celltext(column) = sharedstrings.ChildElements(Integer.Parse(blankcell.CellValue.InnerText)).InnerText
                    Else
                        celltext(column) = blankcell.CellValue.InnerText
                    End If
                End If
                k = k + 1
            Loop Until k > 1
            targetnamerule = New classDefaultTargetName
            ' This loader trims the text itself; the other loaders rely on the record properties
            ' to trim.
            targetnamerule.FDOTSS2TargetName = Trim(celltext(DTParms.FDOTSS2TargetName))
            targetnamerule.FDOTSS3TargetName = Trim(celltext(DTParms.FDOTSS3TargetName))

            DefaultTargetNames.Add(targetnamerule)
        Next
    End Sub

    ''' <summary>
    ''' Fills DefaultMaterials from columns A and B, using the same row alignment and cell scan as
    ''' the target-name loader.
    ''' </summary>
    Private Sub LoadDefaultMaterial(ByVal worksheet As Worksheet, sharedstrings As SharedStringTable)
        Dim blankcell As Cell
        Dim rows As System.Collections.Generic.IEnumerable(Of Row)
        Dim blankrow As Integer
        Dim i As Integer
        Dim actualrow As Integer
        Dim celltext(2 - 1) As String
        Dim k As Integer
        Dim cellletter As String
        Dim materialrule As classDefaultMaterial
        Dim column As Integer

        '   Load the Default materials into the list
        DefaultMaterials.Clear()

        rows = worksheet.Descendants(Of Row)().
        Where(Function(r) r.RowIndex.Value > 1).
        Select(Function(row) row)

        blankrow = 1
        materialrule = New classDefaultMaterial

        For Each row As Row In rows
            actualrow = Int(row.RowIndex) - blankrow
            If actualrow > 1 Then
                For i = 1 To actualrow - 1
                    materialrule = New classDefaultMaterial
                    ' classDefaultMaterial
                    materialrule.FDOTSS2Material = ""
                    materialrule.FDOTSS3Material = ""
                    DefaultMaterials.Add(materialrule)
                Next
            End If
            blankrow = Int(row.RowIndex)

            '   scan the columns of the row in the worksheet
            ReDim celltext(1)
            celltext(0) = ""
            celltext(1) = ""
            k = 0
            Do
                blankcell = DirectCast(row.ElementAtOrDefault(k), Cell)
                If blankcell IsNot Nothing AndAlso blankcell.DataType IsNot Nothing Then
                    column = 0
                    cellletter = blankcell.CellReference.ToString.Substring(0, 1)
                    Select Case cellletter
                        Case "A"
                            column = CMParms.FDOTSS2Material
                        Case "B"
                            column = CMParms.FDOTSS3Material
                        Case Else
                            Exit Do
                    End Select

                    If blankcell.DataType.Value = CellValues.SharedString Then
                        celltext(column) = sharedstrings.ChildElements(Integer.Parse(blankcell.CellValue.InnerText)).InnerText
                    Else
                        celltext(column) = blankcell.CellValue.InnerText
                    End If
                End If
                k = k + 1
            Loop Until k > 1 ' 'end after reading the second cell, which is the SS3 name

            materialrule = New classDefaultMaterial
            ' Stored untrimmed. The classDefaultMaterial getters trim on read, so lookups and
            ' ToString still see trimmed text.
            materialrule.FDOTSS2Material = celltext(0)
            materialrule.FDOTSS3Material = celltext(1)
            DefaultMaterials.Add(materialrule)
        Next
    End Sub

    ''' <summary>
    ''' Fills PointStyleFeatureDefinitions from columns A to C, padding missing rows with empty
    ''' records like the other loaders.
    ''' </summary>
    Private Sub LoadPointStyleFeatureDefinition(ByVal worksheet As Worksheet, sharedstrings As SharedStringTable)
        ' loads the point style feature definitions into the list
        Dim blankcell As Cell
        Dim rows As System.Collections.Generic.IEnumerable(Of Row)
        Dim blankrow As Integer
        Dim i As Integer
        Dim actualrow As Integer
        Dim celltext(3 - 1) As String
        Dim k As Integer
        Dim cellletter As String
        Dim styleFeatureDefinition As classPointStyleFeatureDefinition
        Dim column As Integer

        PointStyleFeatureDefinitions.Clear()

        rows = worksheet.Descendants(Of Row)().
            Where(Function(r) r.RowIndex.Value > 1).
            Select(Function(row) row)

        blankrow = 1
        styleFeatureDefinition = New classPointStyleFeatureDefinition
        For Each row As Row In rows
            actualrow = Int(row.RowIndex) - blankrow
            If actualrow > 1 Then
                For i = 1 To actualrow - 1
                    styleFeatureDefinition = New classPointStyleFeatureDefinition
                    styleFeatureDefinition.PointName = ""
                    styleFeatureDefinition.DraftingStandard = ""
                    styleFeatureDefinition.FeatureDefintion = ""
                    PointStyleFeatureDefinitions.Add(styleFeatureDefinition)
                Next
            End If
            blankrow = Int(row.RowIndex)

            '   scan the columns of the row in the worksheet
            ReDim celltext(2)
            celltext(0) = ""
            celltext(1) = ""
            celltext(2) = ""

            k = 0
            Do

                blankcell = DirectCast(row.ElementAtOrDefault(k), Cell)
                If blankcell IsNot Nothing AndAlso blankcell.DataType IsNot Nothing Then
                    column = 0
                    cellletter = blankcell.CellReference.ToString.Substring(0, 1)
                    Select Case cellletter
                        Case "A"
                            column = PSParms.PointName
                        Case "B"
                            column = PSParms.DraftingStandard
                        Case "C"
                            column = PSParms.FeatureDefinition
                        Case Else
                            Exit Do
                    End Select

                    If blankcell.DataType.Value = CellValues.SharedString Then
                        celltext(column) = sharedstrings.ChildElements(Integer.Parse(blankcell.CellValue.InnerText)).InnerText
                    Else
                        celltext(column) = blankcell.CellValue.InnerText
                    End If
                End If
                ' Three elements are looked at here, one per PSParms column.
                k = k + 1
            Loop Until k > 2 '  'end after reading the third cell, which is the feature definition

            styleFeatureDefinition = New classPointStyleFeatureDefinition
            ' The point name is stored already normalised by PrepareForSearch, which is the form
            ' getPointStyleFeatureDefinition compares against. The raw sheet text is not kept.
            styleFeatureDefinition.PointName = PrepareForSearch(celltext(0))
            styleFeatureDefinition.DraftingStandard = celltext(1)
            styleFeatureDefinition.FeatureDefintion = celltext(2)
            If Not PointStyleFeatureDefinitions.Contains(styleFeatureDefinition) Then
                PointStyleFeatureDefinitions.Add(styleFeatureDefinition)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Fills DefaultStyles from columns A and B, using the same padding and scan as the loaders
    ''' above.
    ''' </summary>
    Private Sub LoadDefaultStyle(ByVal worksheet As Worksheet, sharedstrings As SharedStringTable)
        Dim blankcell As Cell
        Dim rows As System.Collections.Generic.IEnumerable(Of Row)
        Dim blankrow As Integer
        Dim i As Integer
        Dim actualrow As Integer
        Dim celltext(2 - 1) As String
        Dim k As Integer
        Dim cellletter As String
        Dim styleRule As classDefaultStyle
        Dim column As Integer

        '   Add the Default Styles to the list
        DefaultStyles.Clear()

        rows = worksheet.Descendants(Of Row)().
            Where(Function(r) r.RowIndex.Value > 1).
            Select(Function(row) row)

        blankrow = 1
        styleRule = New classDefaultStyle
        For Each row As Row In rows
            actualrow = Int(row.RowIndex) - blankrow
            If actualrow > 1 Then
                For i = 1 To actualrow - 1
                    styleRule = New classDefaultStyle
                    styleRule.FDOTSS2Style = ""
                    styleRule.FDOTSS3Style = ""
                    DefaultStyles.Add(styleRule)
                Next
            End If
            blankrow = Int(row.RowIndex)

            '   scan the columns of the row in the worksheet
            ReDim celltext(1)
            celltext(0) = ""
            celltext(1) = ""

            k = 0
            Do
                blankcell = DirectCast(row.ElementAtOrDefault(k), Cell)
                If blankcell IsNot Nothing AndAlso blankcell.DataType IsNot Nothing Then
                    column = 0
                    cellletter = blankcell.CellReference.ToString.Substring(0, 1)
                    Select Case cellletter
                        Case "A"
                            column = DSParms.FDOTSS2Style
                        Case "B"
                            column = DSParms.FDOTSS3Style
                        Case Else
                            Exit Do
                    End Select
                    If blankcell.DataType.Value = CellValues.SharedString Then
                        celltext(column) = sharedstrings.ChildElements(Integer.Parse(blankcell.CellValue.InnerText)).InnerText
                    Else
                        celltext(column) = blankcell.CellValue.InnerText
                    End If
                End If
                k = k + 1
            Loop Until k > 1 ''  'end after reading the second cell, which is the SS3 style

            styleRule = New classDefaultStyle
            ' Raw text is stored here; the FDOTSS2Style and FDOTSS3Style getters trim it on read.
            styleRule.FDOTSS2Style = celltext(0)
            styleRule.FDOTSS3Style = celltext(1)
            DefaultStyles.Add(styleRule)
        Next
    End Sub

    ''' <summary>
    ''' Fills DefaultStyleConstraintNames from columns A and B. The record setters trim both names
    ''' as they are stored.
    ''' </summary>
    Private Sub LoadDefaultStyleConstraintName(ByVal worksheet As Worksheet, sharedstrings As SharedStringTable)
        Dim blankcell As Cell
        Dim rows As System.Collections.Generic.IEnumerable(Of Row)
        Dim blankrow As Integer
        Dim i As Integer
        Dim actualrow As Integer
        Dim celltext(2 - 1) As String
        Dim k As Integer
        Dim cellletter As String
        Dim styleconstraintrule As classDefaultStyleConstraintName
        Dim column As Integer

        '   Load the Default StyleConstraintNames into the list
        DefaultStyleConstraintNames.Clear()

        rows = worksheet.Descendants(Of Row)().
            Where(Function(r) r.RowIndex.Value > 1).
            Select(Function(row) row)

        blankrow = 1
        styleconstraintrule = New classDefaultStyleConstraintName

        For Each row As Row In rows
            actualrow = Int(row.RowIndex) - blankrow
            If actualrow > 1 Then
                For i = 1 To actualrow - 1
                    styleconstraintrule = New classDefaultStyleConstraintName
                    ' DefaultStyleConstraintName
                    styleconstraintrule.FDOTSS2StyleConstraintName = ""
                    styleconstraintrule.FDOTSS3StyleConstraintName = ""
                    DefaultStyleConstraintNames.Add(styleconstraintrule)
                Next
            End If
            blankrow = Int(row.RowIndex)

            '   scan the columns of the row in the worksheet
            ReDim celltext(1)
            celltext(0) = ""
            celltext(1) = ""

            k = 0
            Do
                blankcell = DirectCast(row.ElementAtOrDefault(k), Cell)
                If blankcell IsNot Nothing AndAlso blankcell.DataType IsNot Nothing Then
                    column = 0
                    cellletter = blankcell.CellReference.ToString.Substring(0, 1)
                    Select Case cellletter
                        Case "A"
                            column = DSCParms.FDOTSS2StyleConstraintName
                        Case "B"
                            column = DSCParms.FDOTSS3StyleConstraintName
                        Case Else
                            Exit Do
                    End Select
                    If blankcell.DataType.Value = CellValues.SharedString Then
                        celltext(column) = sharedstrings.ChildElements(Integer.Parse(blankcell.CellValue.InnerText)).InnerText
                    Else
                        celltext(column) = blankcell.CellValue.InnerText
                    End If
                End If
                k = k + 1
            Loop Until k > 1 ' 'end after reading the second cell, which is the SS3 name

            styleconstraintrule = New classDefaultStyleConstraintName
            styleconstraintrule.FDOTSS2StyleConstraintName = celltext(0)
            styleconstraintrule.FDOTSS3StyleConstraintName = celltext(1)
            DefaultStyleConstraintNames.Add(styleconstraintrule)
        Next
    End Sub

#Region "IDisposable Support"
    ''' <summary>
    ''' Becomes True on the first Dispose, so later calls do nothing.
    ''' </summary>
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The lists are cleared and released only when called through Dispose(). Afterwards the
        ' list properties return Nothing until new lists are assigned.
        If Not Me.disposedValue Then
            If disposing Then
                pvtDefaultTargetNames.Clear()
                pvtDefaultTargetNames = Nothing

                pvtDefaultMaterials.Clear()
                pvtDefaultMaterials = Nothing

                pvtPointStyleFeatureDefinitions.Clear()
                pvtPointStyleFeatureDefinitions = Nothing

                pvtDefaultStyleConstraintNames.Clear()
                pvtDefaultStyleConstraintNames = Nothing

                pvtDefaultStyles.Clear()
                pvtDefaultStyles = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    '   Table for default target names
    '
    Public Class classDefaultTargetName
        ''' <summary>
        ''' With this constructor both names start as Nothing. The getters still return empty
        ''' strings, because Trim turns Nothing into an empty string.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Builds a probe record carrying only the SS2 name, which getDefaultTargetName uses to
        ''' test membership.
        ''' </summary>
        Public Sub New(SS2Name As String)
            FDOTSS2TargetName = SS2Name
        End Sub

        Private pvtFDOTSS2TargetName As String
        Public Property FDOTSS2TargetName As String
            Get
                ' Trimmed on read, not on write, so the stored text keeps any spaces from the
                ' sheet.
                Return Trim(pvtFDOTSS2TargetName)
            End Get
            Set(value As String)
                pvtFDOTSS2TargetName = value
            End Set
        End Property

        Private pvtFDOTSS3TargetName As String
        Public Property FDOTSS3TargetName As String
            Get
                Return Trim(pvtFDOTSS3TargetName)
            End Get
            Set(value As String)
                pvtFDOTSS3TargetName = value
            End Set
        End Property

        ''' <summary>
        ''' Displaying the record shows the SS3 target name, which is the converted value.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return FDOTSS3TargetName
        End Function
    End Class

    '   Table for default materials
    Public Class classDefaultMaterial

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Probe constructor used by getComponentMaterial.
        ''' </summary>
        Public Sub New(SS2Name As String)
            FDOTSS2Material = SS2Name
        End Sub

        Private pvtFDOTSS2Material As String
        Public Property FDOTSS2Material As String
            Get
                Return Trim(pvtFDOTSS2Material)
            End Get
            Set(value As String)
                pvtFDOTSS2Material = value
            End Set
        End Property

        Private pvtFDOTSS3Material As String
        Public Property FDOTSS3Material As String
            Get
                Return Trim(pvtFDOTSS3Material)
            End Get
            Set(value As String)
                pvtFDOTSS3Material = value
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return FDOTSS3Material
        End Function
    End Class

    '   Table for point style feature definitions
    Public Class classPointStyleFeatureDefinition
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Probe constructor used by getPointStyleFeatureDefinition; the name passed in is already
        ''' normalised.
        ''' </summary>
        Public Sub New(name As String)
            PointName = name
        End Sub
        Private pvtPointName As String
        Public Property PointName As String
            Get
                ' Returned as stored, without trimming. The drafting standard and feature
                ' definition, by contrast, are trimmed when set.
                Return pvtPointName
            End Get
            Set(value As String)
                pvtPointName = value
            End Set
        End Property

        Private pvtDraftingStandard As String
        Public Property DraftingStandard As String
            Get
                Return pvtDraftingStandard
            End Get
            Set(value As String)
                pvtDraftingStandard = Trim(value)
            End Set
        End Property

        Private pvtFeatureDefinition As String
        Public Property FeatureDefintion As String
            Get
                Return pvtFeatureDefinition
            End Get
            Set(value As String)
                pvtFeatureDefinition = Trim(value)
            End Set
        End Property

        ''' <summary>
        ''' Displaying the record shows its feature definition.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return FeatureDefintion
        End Function
    End Class

    '   Table for default styles
    Public Class classDefaultStyle
        Public Sub New(FindDefaultStyle As String)
            ' Writes the backing field directly, bypassing the setter. The setter also stores text
            ' untrimmed, so the result is the same.
            pvtFDOTSS2Style = FindDefaultStyle
        End Sub

        Public Sub New()
        End Sub

        Private pvtFDOTSS2Style As String
        Public Property FDOTSS2Style As String
            Get
                Return Trim(pvtFDOTSS2Style)
            End Get
            Set(value As String)
                pvtFDOTSS2Style = value
            End Set
        End Property

        Private pvtFDOTSS3Style As String
        Public Property FDOTSS3Style As String
            Get
                Return Trim(pvtFDOTSS3Style)
            End Get
            Set(value As String)
                pvtFDOTSS3Style = value
            End Set
        End Property
    End Class

    '   Table for default style constraint names
    Public Class classDefaultStyleConstraintName

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Probe constructor used by getPointStyleConstraintName; the setter trims the name.
        ''' </summary>
        Public Sub New(SS2Name As String)
            FDOTSS2StyleConstraintName = SS2Name
        End Sub

        Private pvtFDOTSS2StyleConstraintName As String
        Public Property FDOTSS2StyleConstraintName As String
            Get
                Return Trim(pvtFDOTSS2StyleConstraintName)
            End Get
            Set(value As String)
                ' Trimmed on both write and read, so the stored value never carries outer spaces.
                pvtFDOTSS2StyleConstraintName = Trim(value)
            End Set
        End Property

        Private pvtFDOTSS3StyleConstraintName As String
        Public Property FDOTSS3StyleConstraintName As String
            Get
                Return Trim(pvtFDOTSS3StyleConstraintName)
            End Get
            Set(value As String)
                pvtFDOTSS3StyleConstraintName = Trim(value)
            End Set
        End Property

        ''' <summary>
        ''' Displaying the record shows the SS3 constraint name.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return FDOTSS3StyleConstraintName
        End Function
    End Class
End Class
