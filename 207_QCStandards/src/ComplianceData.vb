' Loads quality-control rules from the "Rule_Filename" worksheet of an xlsx workbook into shared,
' class-wide tables, then matches file names against them. LoadComplianceDataXSLX reads a workbook
' on disk, or an embedded one if that file is absent. Each data row becomes a ComplianceData
' stored under a lowercase key of name, discipline and a duplicate counter built by getKey.
' FindDescriptionData tries ever shorter, later-starting pieces of a file's base name through
' SearchByKeys, which probes those keys up to the shared max counter. All lookups read the shared
' tables, so loading must come before any search, and each load adds to what is already there.
Imports System.IO
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet

Public Class ComplianceData

    Private _name, _discipline, _model As String
    Private _description As String
    Private _compThreshold, _addedThreshold As Integer
    Private _critical, _found, _obsolete As Boolean

    ''' <summary>
    ''' Shared rule table keyed "name^discipline^n", all lowercase, where n counts rules sharing a
    ''' name and discipline starting at 1; values are ComplianceData.
    ''' </summary>
    Private Shared slDescriptionData As New SortedList
    ''' <summary>
    ''' Maps each lowercased discipline to a SortedList of file-name stems; SearchByKeys reads only
    ''' its keys, to enumerate disciplines.
    ''' </summary>
    Private Shared _filenames As New SortedList
    ''' <summary>
    ''' Upper bound for the n suffix probed by SearchByKeys. getKey raises it whenever it meets a
    ''' duplicate, so it can end one above the largest suffix in use.
    ''' </summary>
    Private Shared max As Integer = 1

    ''' <summary>
    ''' Goes through the Name setter, so marker characters are stripped here too.
    ''' </summary>
    Sub New(ByVal Name As String)
        Me.Name = Name
    End Sub

    Sub New()
    End Sub

    ''' <summary>
    ''' Method to find the root discipline from the supplied file info.
    ''' </summary>
    Public Shared Function getRootDiscipline(ByVal fi As FileInfo, ByVal ProjectPath As String) As String

        Dim ext, discFolder As String
        Try
            ' Only the length of ProjectPath is used: the lowercased full path is cut after that
            ' many characters and the first backslash-separated segment is kept, e.g. ProjectPath
            ' "C:\Proj\" with "C:\Proj\Roadway\a.dgn" gives "roadway".
            ext = Mid(fi.FullName.ToLower, Len(ProjectPath) + 1)
            Dim bits = Split(ext, "\")
            discFolder = bits(0)
        Catch ex As Exception
            ' Any exception falls back to the name of the file's immediate folder.
            discFolder = fi.Directory.Name
        End Try

        Return discFolder.ToLower

    End Function

    ''' <summary>
    ''' Searches for a ComplianceData by filename and discipline
    ''' </summary>
    Private Shared Function SearchByKeys(ByVal testname As String, ByVal extension As String, ByVal searchDiscipline As String) As ComplianceData

        ' An empty discipline means search every discipline key in Filenames, in sorted order,
        ' returning the first hit found.
        If searchDiscipline = "" Then
            Dim disc As String
            Dim match As ComplianceData
            disc = ""
            For Each ditem As DictionaryEntry In Filenames
                disc = ditem.Key.ToString.ToLower
                If disc <> "" Then
                    match = SearchByKeys(testname, extension, disc)
                    If match IsNot Nothing Then Return match
                End If
            Next

            Return Nothing
        End If

        Dim key1, key2 As String

        ' Keys are tried first without and then with the file extension, each with suffixes 1 to
        ' max. Stored keys are lowercase, so callers must pass lowercase parts.
        key1 = testname & "^" & searchDiscipline & "^"
        key2 = testname & extension & "^" & searchDiscipline & "^"
        For count As Integer = 1 To ComplianceData.max
            If slDescriptionData.Contains(key1 & count.ToString) Then Return slDescriptionData(key1 & count.ToString)
        Next

        For count As Integer = 1 To ComplianceData.max
            If slDescriptionData.Contains(key2 & count.ToString) Then Return slDescriptionData(key2 & count.ToString)
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Find the description data given a file name (with an extension)
    ''' </summary>
    Public Shared Function FindDescriptionData(ByVal fname As String, ByVal AllDescriplines As Boolean) As ComplianceData
        Return FindDescriptionData(New FileInfo(fname), AllDescriplines)
    End Function

    ''' <summary>
    ''' Find the description data for the given file info object
    ''' </summary>
    ''' <param name="fi">File info object to find the description data for</param>
    ''' <returns> ComplianceData for the FileInfo if successful; Nothing otherwise</returns>
    Public Shared Function FindDescriptionData(ByVal fi As FileInfo, ByVal AllDesciplines As Boolean) As ComplianceData


        Try
            Dim disciplineName, testname As String
            Dim extension As String = fi.Extension.ToLower
            Dim match As ComplianceData

            testname = Path.GetFileNameWithoutExtension(fi.Name).ToLower
            disciplineName = fi.Directory.Name.ToLower
            Dim namelength As Integer = testname.Length
            ' With AllDesciplines the empty discipline makes SearchByKeys scan every discipline
            ' rather than only the file's own folder name.
            If AllDesciplines Then disciplineName = ""

            Dim minimum As Integer = 4

            ' Tries prefixes from the full name down to four characters; names shorter than four
            ' skip all five passes.
            For count As Integer = namelength To minimum Step -1
                match = SearchByKeys(Mid(testname, 1, count), extension, disciplineName)
                If match IsNot Nothing Then
                    Return match  'We found it
                End If
            Next

            ' The later passes drop one to four leading characters. Mid clips at the end of the
            ' string, so the first tries repeat; e.g. "abcdefg" at start 2 gives "bcdefg",
            ' "bcdefg", "bcdef", "bcde".
            For count As Integer = namelength To minimum Step -1
                match = SearchByKeys(Mid(testname, 2, count), extension, disciplineName)
                If match IsNot Nothing Then
                    Return match  'We found it
                End If
            Next

            For count As Integer = namelength To minimum Step -1
                match = SearchByKeys(Mid(testname, 3, count), extension, disciplineName)
                If match IsNot Nothing Then
                    Return match  'We found it
                End If
            Next

            For count As Integer = namelength To minimum Step -1
                match = SearchByKeys(Mid(testname, 4, count), extension, disciplineName)
                If match IsNot Nothing Then
                    Return match  'We found it
                End If
            Next

            For count As Integer = namelength To minimum Step -1
                match = SearchByKeys(Mid(testname, 5, count), extension, disciplineName)
                If match IsNot Nothing Then
                    Return match  'We found it
                End If
            Next

            ' Three-character prefixes are tried only for these two, since the loops above never
            ' go below four characters.
            If (Left(testname, 3).ToLower = "cm_") OrElse (Left(testname, 3).ToLower = "cs_") Then
                match = SearchByKeys(Left(testname, 3), extension, disciplineName)
                If match IsNot Nothing Then
                    Return match      'We found it
                End If
            End If

            ' A three-character name never enters the loops, so "edi" is tried here as the whole
            ' name.
            If testname.ToLower = "edi" Then       'Fix for the old EDI Extension Standard Name
                match = SearchByKeys(Left(testname, 3), extension, disciplineName)
                If match IsNot Nothing Then
                    Return match      'We found it
                End If
            End If
        Catch ex As Exception
        End Try


        ' An exception anywhere in the search also ends here with Nothing.
        Return Nothing       'Didnt find it.

    End Function

    Public Function CompThresholdMet(ByVal percent As String) As Boolean

        ' A threshold of 0 or -1 never reports. Otherwise True means the percentage is below the
        ' threshold, e.g. threshold 95 with "90%" gives True and with "95%" gives False.
        If (CompThreshold = -1) Or (CompThreshold = 0) Then Return False
        Dim percentValue As Double

        Try
            ' Val reads only a leading number, so text without one counts as 0; a Nothing string
            ' fails on Replace and the Catch returns True.
            percentValue = Val(percent.Replace("%", ""))
        Catch ex As Exception
            Return True
        End Try

        If percentValue < CompThreshold Then Return True

        Return False

    End Function

    Public Function AddedThresholdMet(ByVal percent As String) As Boolean

        Dim percentValue As Double

        Try
            percentValue = Val(percent.Replace("%", ""))
        Catch ex As Exception
            Return True
        End Try

        ' The result depends only on the percentage being above zero, e.g. "0.5%" gives True and
        ' "0%" gives False.
        If percentValue > 0 Then Return True

        Return False

    End Function

    Public Shared Property Filenames As SortedList
        Get
            Return _filenames
        End Get
        Set(value As SortedList)
            _filenames = value
        End Set
    End Property

    ''' <summary>
    ''' The name attached to these rules
    ''' </summary>
    ''' <value>
    ''' <para>Property NAME As STRING
    ''' </para>
    ''' </value>
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            ' Strips "*", "b#", "B#" and "%", so keys are built from the bare rule name.
            _name = Replace(value, "*", "").Replace("b#", "").Replace("B#", "").Replace("%", "")
        End Set
    End Property

    Public Property Discipline() As String
        Get
            Return _discipline
        End Get
        Set(ByVal value As String)
            _discipline = value
        End Set
    End Property

    Public Property Model() As String
        Get
            Return _model
        End Get
        Set(ByVal value As String)
            _model = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return _description
        End Get
        Set(ByVal value As String)
            _description = value
        End Set
    End Property

    Public Property CompThreshold() As Integer
        Get
            Return _compThreshold
        End Get
        Set(ByVal value As Integer)
            _compThreshold = value
        End Set
    End Property

    Public Property AddedThreshold() As Integer
        Get
            Return _addedThreshold
        End Get
        Set(ByVal value As Integer)
            _addedThreshold = value
        End Set
    End Property

    Public Property isCritical() As Boolean
        Get
            Return _critical
        End Get
        Set(ByVal value As Boolean)
            _critical = value
        End Set
    End Property

    Public Property isObsolete() As Boolean
        Get
            Return _obsolete
        End Get
        Set(ByVal value As Boolean)
            _obsolete = value
        End Set
    End Property

    Public Property Found() As Boolean
        Get
            Return _found
        End Get
        Set(ByVal value As Boolean)
            _found = value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return "Compliance Data = " & Name & " Discipline:" & Discipline & " Model:" & Model & " Comp:" & CompThreshold.ToString & " Add:" & AddedThreshold.ToString & " Critical:" & isCritical.ToString & " Obsolete:" & Me.isObsolete.ToString & " Description: " & Description
    End Function


    ''' <summary>
    ''' Computed on each read from the current table contents, so it must be read before the rule is
    ''' added, as the loader does; reading it afterwards gives the next free suffix.
    ''' </summary>
    Public ReadOnly Property Key() As String
        Get
            Return getKey()
        End Get
    End Property

    Private Function getKey() As String
        'When we add to the database, there can be 2 name entries for each BR.  We have to see if we find an entry 
        'already with the same name in the database
        Dim result As String
        Dim count As Integer

        ' Finds the first free suffix: with "x^roadway^1" and "x^roadway^2" stored, it returns
        ' "x^roadway^3" and raises max to at least 4.
        result = (Name & "^" & Discipline & "^" & "1").ToLower

        Try
            count = 2
            While slDescriptionData.Contains(result)
                result = (Name & "^" & Discipline & "^" & count.ToString).ToLower
                count = count + 1
                If count > max Then max = count
            End While
        Catch ex As Exception

        End Try

        Return result

    End Function

    ''' <summary>
    ''' Load ComplianceData from an xlsx file
    ''' </summary>
    Public Shared Function LoadComplianceDataXSLX(ByVal fname As String) As Boolean
        Dim fi As New FileInfo(fname)
        If fi.Exists Then
            ' The workbook is opened read-only.
            Using document As SpreadsheetDocument = SpreadsheetDocument.Open(fi.FullName, False)
                OpenDocument(document)
            End Using
            Return True
        Else
            ' Without the file on disk, the workbook embedded in the assembly is used; the result
            ' is False only when neither is available.
            Dim resourceStream As Stream = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("QCStandards.MasterStandards.xlsx")
            If resourceStream IsNot Nothing Then
                Using document As SpreadsheetDocument = SpreadsheetDocument.Open(resourceStream, False)
                    OpenDocument(document)
                End Using
                Return True
            End If
            Return False
        End If
    End Function

    Private Shared Sub OpenDocument(ByVal document As SpreadsheetDocument)
        Dim book As Workbook = document.WorkbookPart.Workbook
        Dim sheetList As IEnumerable(Of Sheet) = book.Descendants(Of Sheet)()
        Dim stringTable As SharedStringTable = document.WorkbookPart.SharedStringTablePart.SharedStringTable
        ' First throws if no sheet is named "Rule_Filename"; that exception is not caught here and
        ' passes out of LoadComplianceDataXSLX.
        Dim relationshipId As String = sheetList.First(Function(s) s.Name = "Rule_Filename").Id
        Dim sheetPart As WorksheetPart = CType(document.WorkbookPart.GetPartById(relationshipId), WorksheetPart)
        LoadRule_Filename_Worksheet(sheetPart.Worksheet, stringTable)
    End Sub

    Private Shared Sub LoadRule_Filename_Worksheet(ByVal ruleSheet As Spreadsheet.Worksheet, ByVal sharedStrings As SharedStringTable)
        Dim currentCell As Cell
        Dim cellText() As String

        ' One Try wraps all rows, so an error in any row, such as a bad shared-string index,
        ' silently stops loading there while rows already added stay in the tables.
        Try
            ' Row 1 is skipped as a header.
            Dim rows = From r In ruleSheet.Descendants(Of Row)() Where r.RowIndex.Value > 1 Select r

            For Each dataRow As Row In rows
                ReDim cellText(8)
                For cellcount As Integer = 0 To 8
                    ' Cells are taken by their column letter (A to I), so a blank cell left out of
                    ' the file leaves only its own value empty; cells stored without a reference go
                    ' by position. Cells without a DataType stay "".
                    If dataRow.Elements(Of Cell)().Any(Function(c) c.CellReference IsNot Nothing) Then
                        currentCell = dataRow.Elements(Of Cell)().FirstOrDefault(Function(c) c.CellReference IsNot Nothing AndAlso c.CellReference.Value.TrimEnd("0123456789".ToCharArray()) = ChrW(65 + cellcount))
                    Else
                        currentCell = dataRow.ElementAtOrDefault(cellcount)
                    End If
                    cellText(cellcount) = ""
                    If currentCell IsNot Nothing Then
                        If currentCell.DataType IsNot Nothing Then
                            If currentCell.CellValue Is Nothing Then
                                If currentCell.InlineString IsNot Nothing Then cellText(cellcount) = currentCell.InlineString.InnerText
                            ElseIf currentCell.DataType.Value = CellValues.SharedString Then
                                ' Shared-string cells hold an index into the workbook's string
                                ' table, which is resolved to its text here.
                                cellText(cellcount) = sharedStrings.ChildElements(Int32.Parse(currentCell.CellValue.InnerText)).InnerText
                            Else
                                cellText(cellcount) = currentCell.CellValue.InnerText
                            End If
                        End If
                    End If
                Next
                Dim ruleName As String
                ruleName = Trim(cellText(3))
                ' The Name setter lowercases nothing itself, so the name is lowercased here before
                ' the markers are stripped.
                Dim rule As New ComplianceData(ruleName.ToLower)

                rule.Discipline = cellText(1)
                ' A blank discipline defaults to "roadway" and a blank model to "default".
                If Trim(rule.Discipline) = "" Then rule.Discipline = "roadway"

                rule.Model = cellText(4)
                If Trim(rule.Model) = "" Then rule.Model = "default"

                rule.Description = cellText(5)

                Dim critical As String
                critical = Trim(cellText(0))
                ' Any non-blank text in column A marks the rule critical, which sets a compliance
                ' threshold of 95 instead of 80.
                rule.isCritical = (Trim(cellText(0)) <> "")

                If rule.isCritical Then
                    rule.CompThreshold = 95
                Else
                    rule.CompThreshold = 80
                End If
                rule.AddedThreshold = 100

                rule.isObsolete = (Trim(cellText(8)) <> "")

                ' Key is read before Add, so a repeated name and discipline gets the next suffix
                ' instead of raising a duplicate-key error.
                ComplianceData.slDescriptionData.Add(rule.Key, rule)     'Add it to our database of BR data

                Dim disc, index As String
                Dim pos As Integer

                disc = rule.Discipline.ToLower
                If Not Filenames.Contains(disc) Then
                    Filenames.Add(disc, New SortedList)
                End If

                ' The stem is the rule name without "b#" and "*", cut at the first dot, e.g.
                ' "b#cm_design.dgn" becomes "cm_design"; a repeated stem is kept once per
                ' discipline.
                index = ruleName.ToLower.Replace("b#", "").Replace("*", "")

                pos = InStr(index, ".")
                If pos > 0 Then
                    index = Mid(index, 1, pos - 1)
                End If

                Dim t As SortedList
                t = Filenames(disc)
                If Not t.Contains(index) Then
                    t.Add(index, "1")
                End If

            Next

        Catch ex As Exception
        End Try

    End Sub

End Class
