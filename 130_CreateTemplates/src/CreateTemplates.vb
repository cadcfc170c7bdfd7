' Loads layer and filename rules from an xlsx standards workbook and answers whether a drawing
' file name or a layer fits them. The constructor finds the workbook path and reads the Rule_Level
' sheet. That sheet yields a per-rule table of layers and a flat list of level rules. It then
' reads the Rule_Filename sheet, which fills the filename-prefix map and the critical file list
' and attaches file rules to matching level rules. The lookup methods all read this shared state,
' so their answers depend on the constructor's load having filled it. Load failures are caught and
' reported through Status rather than thrown.
Imports System.IO
Imports System.Text.RegularExpressions
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
''' <summary>
''' Inherits ECSO_LevelRulesFileData, but the loaded level rules are kept in the separate
''' LevelRulesFileData property, not in the inherited list.
''' </summary>
Public Class classLayerRules : Inherits ECSO_LevelRulesFileData
    ''' <summary>
    ''' Stays "True" unless the constructor catches an exception, which replaces it with the
    ''' exception message, so any other value signals a failed load.
    ''' </summary>
    Private _status As String = "True"
    Private _database As String = ""  'path to the rules xlsx file
    Private _LevelRulesFileData As ECSO_LevelRulesFileData
    ''' <summary>
    ''' Rule File names (column D) as read from Rule_Filename rows whose Design Standard ID (column
    ''' A) is filled; Critical compares them exactly, isCritical as wildcard patterns.
    ''' </summary>
    Private _criticalFileList As List(Of String)
    ''' <summary>
    ''' Maps a filename prefix (column D lowercased with "b#" and "%" removed) to the row's Level
    ''' ID. Keys compare case-insensitively and stay sorted, so lookups scan from the last key
    ''' backward: with keys "abc" and "abcd", a name "abcdx" meets "abcd" first.
    ''' </summary>
    Private _validFileList As SortedDictionary(Of String, String)
    ''' <summary>
    ''' Rule file name (Rule_Level column E) to its layers, filled by LoadRuleLevels with caseless
    ''' keys and at most one layer per caseless name in each list.
    ''' </summary>
    Private ruleTable As Dictionary(Of String, List(Of clsLayer))
    ''' <summary>
    ''' A path that exists as a file is used directly; otherwise the argument is read as an
    ''' environment variable naming a folder, and the fixed relative workbook path is appended to
    ''' it.
    ''' </summary>
    Public Sub New(PELTELINRuleStandards As String)
        Try
            'The variable should be a path name entered as a command-line parameter, but if it is empty, then
            'the variable should look for the PELTELIN CADD database environment variables to find the path.
            Dim info As New IO.FileInfo(PELTELINRuleStandards)
            If info.Exists Then
                _database = info.FullName
            Else
                ' An unset variable gives Nothing, which Path.Combine rejects with an exception,
                ' so control reaches the Catch and Status takes the message.
                _database = Path.Combine(Environment.GetEnvironmentVariable(PELTELINRuleStandards), "Support\QC\PELTELIN2010_V8i_MasterStandards.xlsx")
            End If
            ' Both collections must exist before the load, because LoadRuleFiles adds entries to
            ' them.
            _criticalFileList = New List(Of String)
            _validFileList = New SortedDictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)
            LevelRulesFileData = ExtractLevelRulesFileData(Database)
        Catch ex As System.Exception
            _status = ex.Message
            MsgBox("Exception in loaded Standards Rules: " & ex.Message)
        End Try

    End Sub
    Public ReadOnly Property Database As String
        Get
            Return _database
        End Get
    End Property
    Public ReadOnly Property Status As String
        Get
            Return _status
        End Get
    End Property
    ''' <summary>
    ''' Returns the table itself, so changes made through it also change what isLayerValid sees.
    ''' </summary>
    Public ReadOnly Property ruleList() As Dictionary(Of String, List(Of clsLayer))
        Get
            Return ruleTable
        End Get
    End Property
    ''' <summary>
    ''' return true if file is listed as critical file
    ''' </summary>
    ''' <param name="filename">Given filename to check</param>
    ''' <returns>True if file is listed as critical else False</returns>
    Public Function Critical(filename As String) As Boolean
        ' Exact match of the lowered name against entries stored as read, so an entry holding
        ' capitals cannot equal it; a Nothing filename throws inside the Try and ends as False.
        Try
            If _criticalFileList.Contains(filename.ToLower) Then Return True
        Catch
        End Try
        Return False
    End Function
    Public Property LevelRulesFileData As ECSO_LevelRulesFileData
        Get
            Return _LevelRulesFileData
        End Get
        Set(value As ECSO_LevelRulesFileData)
            _LevelRulesFileData = value
        End Set
    End Property
    ''' <summary>
    ''' Resolves the file's Level ID with getRuleForFile and looks for the layer name, caseless, in
    ''' the ruleTable list under that key.
    ''' </summary>
    Public Function isLayerValid(layer As String, fname As String) As Boolean
        Dim rule As String = getRuleForFile(fname)
        Dim layerTbl As New List(Of clsLayer)
        ' On a missing key TryGetValue replaces the list created above with Nothing, which is what
        ' the next check relies on to return False.
        ruleTable.TryGetValue(rule, layerTbl)
        If layerTbl Is Nothing Then Return False
        For Each l As clsLayer In layerTbl
            If l.layerName.ToLower = layer.ToLower Then Return True
        Next

        Return False
    End Function
    ''' <summary>
    ''' This function checks the filename against the critical file list.
    ''' </summary>
    ''' <param name="fname">filename to check</param>
    ''' <returns>True if the filename matches a critical file entry</returns>
    Public Function isCritical(fname As String) As Boolean
        ' Each sheet entry is the pattern and fname the candidate, so wildcards written in the
        ' sheet apply; the first match returns True.
        Try
            For Each critical As String In _criticalFileList
                If NamesMatch(critical, fname) Then Return True
            Next
        Catch ex As System.Exception
            Debug.WriteLine(ex.Message)
        End Try

        Return False
    End Function
    ''' <summary>
    ''' given a filename validate it against the rules spreadsheet name entries.
    ''' </summary>
    ''' <param name="fname">base name of file to validate</param>
    ''' <returns>True if file is valid for rules in SS</returns>
    Public Function isFilenameValid(fname As String) As Boolean
        ' Same backward prefix scan as getRuleForFile, reporting only whether a key matched. It
        ' uses Utilities.StripToBaseFilename, not the private Shared method in this class.
        Try
            Dim tstr As String = Utilities.StripToBaseFilename(fname)
            'find corresponding Standard file for filename.
            For i As Integer = _validFileList.Count - 1 To 0 Step -1
                ' A key "abc*" becomes "abc" and accepts "ABCdef"; a key that is empty after
                ' removing '*' accepts any name, since every string starts with "".
                If tstr.ToLower.StartsWith(_validFileList.Keys(i).Replace("*", "").ToLower) Then
                    Return True
                End If
            Next

        Catch ex As System.Exception
            Debug.WriteLine(ex.Message)
            Return False
        End Try

        Return False
    End Function
    ''' <summary>
    ''' Example: "C:\dw\b12road.dgn" drops the folder and ".dgn" to give "b12road", then the leading
    ''' 'b' and digits to give "road". Any exception, such as an invalid path, yields "".
    ''' </summary>
    Private Shared Function StripToBaseFilename(filename As String) As String
        'remove wild-card characters
        filename = filename.Replace("*", "")
        Try
            Dim info As New IO.FileInfo(filename)
            filename = info.FullName.Substring(0, info.FullName.Length - info.Extension.Length)
            Dim temp() As String = filename.Split("\")
            filename = temp(temp.Length - 1)
            'remove "b" + Num from front of file.
            'Find out if fname begins with these (similar) characters.
            Dim tstr As String = Regex.Replace(filename, "^b\d+", "", RegexOptions.IgnoreCase)
            Return tstr
        Catch ex As System.Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Returns the Level ID stored under the last key, in sorted order, that is a caseless prefix
    ''' of the stripped name, or "" when none matches or on error. Example: with keys "ab" and
    ''' "abc", name "abcx" gets the value of "abc".
    ''' </summary>
    Public Function getRuleForFile(fname As String) As String

        Try
            Dim found As Boolean = False
            Dim tstr As String = Utilities.StripToBaseFilename(fname)
            'find corresponding Standard file for filename.
            Dim ruleIndex As Integer
            For ruleIndex = _validFileList.Count - 1 To 0 Step -1
                If tstr.ToLower.StartsWith(_validFileList.Keys(ruleIndex).Replace("*", "").ToLower) Then
                    found = True : Exit For
                End If
            Next
            If found Then
                ' Values enumerates in the same sorted order as Keys, so the index that found the
                ' key also finds its value.
                Return _validFileList.Values(ruleIndex)
            Else
                Return ""
            End If

        Catch ex As System.Exception
            Debug.WriteLine(ex.Message)
            Return ""
        End Try

        Return ""
    End Function
    ''' <summary>
    ''' Gives the CriticalLevel text (Rule_Level column D) of the first level rule whose name
    ''' matches case-insensitively, or "" when none matches.
    ''' </summary>
    Public Function isCriticalLayer(lyrName As String) As String
        If LevelRulesFileData Is Nothing Then
            Return False
        End If

        For Each LRule As ECSO_LevelRuleData In LevelRulesFileData.LevelRuleData
            If LRule.LevelName.ToLower = lyrName.ToLower Then
                Return LRule.CriticalLevel
            End If
        Next
        Return ""
    End Function
    ''' <summary>
    ''' fname1 is the pattern and fname2 the candidate, both lowercased. The checks require index
    ''' &gt; 0, so a '*', '%' or '#' in the first position is left as plain text.
    ''' </summary>
    Private Function NamesMatch(fname1 As String, fname2 As String) As Boolean
        Dim name1 As String = fname1.ToLower
        Dim name2 As String = fname2.ToLower
        Dim index As Integer = 0

        ' Everything from the last '*' on is dropped: "abc*" becomes "abc".
        index = name1.LastIndexOf("*")
        If index > 0 Then name1 = name1.Substring(0, index)

        index = name1.IndexOf("%")
        'remove '%' character to end of name
        If index > 0 Then
            name1 = name1.Substring(0, index)
            index = name2.IndexOfAny("0123456789".ToCharArray)
            If index = name1.Length Then 'start of number - number of characters in name1 aka char after name1
                'Compare for caseless match...name2 can contain more characters to the right - we only care about the chars to the left.
                If name2.StartsWith(name1, True, Nothing) Then
                    Debug.WriteLine(name2 & " =? " & name1)
                    Return True
                End If
            End If
        Else
            ' Only the text after the last '#' is kept: "b#road" becomes "road", which must then
            ' prefix the candidate.
            index = name1.LastIndexOf("#")
            If index > 0 Then name1 = name1.Substring(index + 1)
            'Compare for caseless match...name2 can contain more characters to the right - we only care about the chars to the left.
            If name2.StartsWith(name1, True, Nothing) Then
                Debug.WriteLine(name2 & " =? " & name1)
                Return True
            End If

            'compare assuming name2 has a leading 'b'
            If name2.StartsWith("b", True, Nothing) Then
                Dim ca() As Char = "0123456789".ToCharArray
                name2 = name2.Substring(1).TrimStart(ca)
                'Compare for caseless match...name2 can contain more characters to the right - we only care about the chars to the left.
                If name2.StartsWith(name1, True, Nothing) Then
                    Debug.WriteLine(name2 & " =? " & name1)
                    Return True
                End If
            End If
        End If
        Debug.WriteLine(name2 & " <> " & name1)
        Return False
    End Function
    ''' <summary>
    ''' Strips a leading 'b'+digits and the trailing digits from fname. It returns True when a level
    ''' rule named like the layer, caseless, holds a file rule whose FileFormat equals the stripped
    ''' name. It also returns True when no level rules are loaded.
    ''' </summary>
    Private Function SearchLevelRules(layer As String, fname As String) As Boolean
        fname = StripAllFilename(fname)
        If LevelRulesFileData Is Nothing Then Return True

        For Each LRule As ECSO_LevelRuleData In LevelRulesFileData.LevelRuleData
            Try
                If LRule.LevelName.ToLower.CompareTo(layer.ToLower) = 0 Then
                    For Each rdata As ECSO_RuleData In LRule.RuleDataList
                        Dim tstr As String = ""
                        Dim tlng As Integer = 0
                        Try
                            If rdata.FileFormat.ToLower = fname.ToLower Then
                                Return True
                            End If
                        Catch ex As System.Exception
                            Debug.WriteLine(ex.Message)
                        End Try

                    Next
                End If
            Catch ex As System.Exception
                Debug.WriteLine(ex.Message)
            End Try

        Next
    End Function
    ''' <summary>
    ''' Example: "b12road45" gives "road". The \z anchor ties the second pattern to the very end, so
    ''' only the final run of digits goes; any exception yields "".
    ''' </summary>
    Private Shared Function StripAllFilename(filename As String) As String
        'remove "b" + Num from front of file.
        Try
            Dim tstr As String = Regex.Replace(filename, "^b\d+", "", RegexOptions.IgnoreCase)
            tstr = Regex.Replace(tstr, "\d+\z", "")
            Return tstr

        Catch ex As System.Exception
            Return ""
        End Try
    End Function
#Region "Open XML"
    ''' <summary>
    ''' Opens the workbook read-only. Rule_Level is read first because LoadRuleFiles attaches file
    ''' rules to the level rules that pass produces.
    ''' </summary>
    Private Function ExtractLevelRulesFileData(XLSX_FileSpec As String) As ECSO_LevelRulesFileData
        Using document = SpreadsheetDocument.Open(XLSX_FileSpec, False)
            Dim workbookPart As Packaging.WorkbookPart = document.WorkbookPart
            Dim sheets As IEnumerable(Of Sheet) = workbookPart.Workbook.Descendants(Of Sheet)()
            ' Text cells are resolved through this shared string table.
            Dim sharedStringTable As SharedStringTable = document.WorkbookPart.SharedStringTablePart.SharedStringTable
            ' First() throws when no sheet has this exact name; the constructor's Catch then
            ' records the message.
            Dim relationshipId As String = (From sheet In sheets Where sheet.Name = "Rule_Level" Select CType(sheet.Id, String)).First()
            Dim worksheetPart1 As Packaging.WorksheetPart = CType(document.WorkbookPart.GetPartById(relationshipId), Packaging.WorksheetPart)
            Dim rl As ECSO_LevelRulesFileData = LoadRuleLevels(worksheetPart1.Worksheet, sharedStringTable)
            relationshipId = (From sheet In sheets Where sheet.Name = "Rule_Filename" Select CType(sheet.Id, String)).First()
            Dim worksheetPart2 As Packaging.WorksheetPart = CType(document.WorkbookPart.GetPartById(relationshipId), Packaging.WorksheetPart)
            rl = LoadRuleFiles(worksheetPart2.Worksheet, sharedStringTable, rl)
            Return rl
        End Using
    End Function
    ''' <summary>
    ''' The cell of column i (A is 0) by its reference letter, so a blank cell left out of the file
    ''' leaves only its own value empty; a row whose cells hold no reference goes by position.
    ''' </summary>
    Private Shared Function CellAt(row As Row, i As Integer) As Cell
        ' With no cell references, cells are taken by position. Otherwise column i is the letter
        ' ChrW(65 + i): for i = 2, "C7" trims its digits to "C" and matches. A two-letter
        ' reference such as "AA7" equals no single letter.
        If Not row.Elements(Of Cell)().Any(Function(c) c.CellReference IsNot Nothing) Then Return row(i)
        Return row.Elements(Of Cell)().FirstOrDefault(Function(c) c.CellReference IsNot Nothing AndAlso c.CellReference.Value.TrimEnd("0123456789".ToCharArray()) = ChrW(65 + i))
    End Function
    Private Function LoadRuleFiles(worksheet As Worksheet, sharedStrings As SharedStringTable, levelRulesFileData As ECSO_LevelRulesFileData) As ECSO_LevelRulesFileData
        Dim rows As IEnumerable(Of Row) = From row In worksheet.Descendants(Of Row)() Where row.RowIndex.Value > 1 Select row
        For Each row As Row In rows
            Dim rvalues(8) As String
            For i As Integer = 0 To 8
                Dim cell As Cell = CellAt(row, i)
                rvalues(i) = ""
                If Not (cell Is Nothing) Then
                    ' A cell without a DataType stays "" here, so an untyped numeric cell reads as
                    ' empty in this sheet.
                    If Not (cell.DataType Is Nothing) Then
                        If cell.DataType.Value = CellValues.SharedString Then
                            ' A shared-string cell stores an index into the table: a value of "5"
                            ' takes the text of the sixth string item.
                            rvalues(i) = sharedStrings.ChildElements(Integer.Parse(cell.CellValue.InnerText)).InnerText
                        Else
                            rvalues(i) = cell.CellValue.InnerText
                        End If
                    End If
                End If
            Next
            'Design Standard ID: rvalue(0)
            'Title of Standards File : rvalue(1)
            'Standards File ID: rvalue(2)
            'Rule File (name) : rvalue(3)          ' Required File name (zero or more). Wildcard characters are '#' to represent any single digit, or “*” to represent zero or more of any character. 
            'File Format: rvalue(4)                ' Required File format. 
            'Rule Level.Level Name (Required) : rvalue(5)
            'Rule Level.Level ID (Required) : rvalue(6)
            'Rule Level.design element value(Required) : rvalue(7)
            'Rule Level.Element Format : rvalue(8) ' Absolute name for the level: Level Id. For wildcard based names, similar to the rule file specification above.
            If rvalues(8) = "" Then
                Dim ruleFile As String = rvalues(3)
                Dim ruleStandard As String = rvalues(6)
                ' Example: "B#Road%" lowers to "b#road%", loses "b#" and then "%", giving the key
                ' "road".
                Dim shortRuleStandard As String = rvalues(3).ToLower.Replace("b#", "").Replace("%", "")
                'good entries- specifically level rules entries with .
                If _validFileList.ContainsKey(shortRuleStandard) = False Then
                    Try
                        _validFileList.Add(shortRuleStandard, ruleStandard)
                    Catch ex As System.Exception
                        Dim asdf = 0
                    End Try
                End If
                'add filename rule to rules tree.
                For Each tmp As ECSO_LevelRuleData In levelRulesFileData.LevelRuleData
                    If ruleStandard = tmp.RuleFileName Then
                        Dim rData As New ECSO_RuleData
                        rData.RuleFile = ruleStandard
                        rData.FileFormat = rvalues(3)
                        rData.Description = rvalues(2)
                        ' Any text in Design Standard ID marks the file rule critical.
                        If rvalues(0) <> "" Then rData.IsCritical = True
                        tmp.RuleDataList.Add(rData)
                    End If
                Next
                If rvalues(0) <> "" Then _criticalFileList.Add(ruleFile)
            End If
        Next

        Return levelRulesFileData
    End Function
    ''' <summary>
    ''' Makes two passes over the Rule_Level rows below the header, and the lazy query re-reads the
    ''' rows each time. The first pass (columns A to Q) builds ruleTable from rows with column A
    ''' empty and column E filled. The second (columns A to G) adds a level rule for every row,
    ''' whatever column A holds.
    ''' </summary>
    Private Function LoadRuleLevels(worksheet As Worksheet, sharedStrings As SharedStringTable) As ECSO_LevelRulesFileData
        Dim rdata As ECSO_LevelRulesFileData = New ECSO_LevelRulesFileData()
        Dim rows As IEnumerable(Of Row) = From row In worksheet.Descendants(Of Row)() Where row.RowIndex.Value > 1 Select row
        ruleTable = New Dictionary(Of String, List(Of clsLayer))(StringComparer.CurrentCultureIgnoreCase)
        For Each row As Row In rows
            Dim rvalues(16) As String
            For i As Integer = 0 To 16
                Dim cell As Cell = CellAt(row, i)
                rvalues(i) = ""
                If Not (cell Is Nothing) Then
                    If Not (cell.DataType Is Nothing) Then
                        If cell.DataType.Value = CellValues.SharedString Then
                            rvalues(i) = sharedStrings.ChildElements(Integer.Parse(cell.CellValue.InnerText)).InnerText
                        Else
                            rvalues(i) = cell.CellValue.InnerText
                        End If
                    ElseIf Not (cell.CellValue Is Nothing) Then
                        rvalues(i) = cell.CellValue.InnerText
                    End If
                End If
            Next
            If Not rvalues(4) Is Nothing AndAlso rvalues(4) <> "" Then
                If rvalues(0) = "" Then
                    Dim layer As New clsLayer()
                    ' The first row for a rule file creates its list; later rows extend it.
                    If Not ruleTable.ContainsKey(rvalues(4)) Then
                        Dim layerList As List(Of clsLayer) = New List(Of clsLayer)()
                        layer.library = rvalues(1)
                        layer.layerName = rvalues(6)
                        layer.critical = rvalues(3)
                        layer.description = rvalues(7)
                        layer.color = rvalues(8)
                        layer.linestyle = rvalues(9)
                        layer.linetype = rvalues(10)
                        layer.weight = rvalues(11)
                        layer.plot = rvalues(14)
                        layer.plotstyle = rvalues(15)
                        layer.platform = rvalues(16)
                        layerList.Add(layer)
                        ruleTable.Add(rvalues(4), layerList)
                    Else
                        Dim layerList As List(Of clsLayer) = New List(Of clsLayer)()
                        ' TryGetValue swaps in the list already stored under the key, so the Add
                        ' below changes the table's own list.
                        ruleTable.TryGetValue(rvalues(4), layerList)
                        Dim found As Boolean = False
                        For i As Integer = 0 To layerList.Count - 1
                            ' Column G is the layer name; a caseless repeat within one rule file
                            ' is skipped, so the first row for that name keeps its attributes.
                            If layerList(i).layerName.ToLower = rvalues(6).ToLower Then found = True : Exit For
                        Next
                        If found = False And rvalues(0) = "" Then
                            layer.library = rvalues(1)
                            layer.layerName = rvalues(6)
                            layer.critical = rvalues(3)
                            layer.description = rvalues(7)
                            layer.color = rvalues(8)
                            layer.linestyle = rvalues(9)
                            layer.linetype = rvalues(10)
                            layer.weight = rvalues(11)
                            layer.plot = rvalues(14)
                            layer.plotstyle = rvalues(15)
                            layer.platform = rvalues(16)
                            layerList.Add(layer)
                        End If
                    End If
                End If
            End If
        Next

        For Each row As Row In rows
            Dim rvalues(6) As String
            For i As Integer = 0 To 6
                Dim cell As Cell = CellAt(row, i)
                rvalues(i) = ""
                If Not (cell Is Nothing) Then
                    If Not (cell.DataType Is Nothing) Then
                        If cell.DataType.Value = CellValues.SharedString Then
                            rvalues(i) = sharedStrings.ChildElements(Integer.Parse(cell.CellValue.InnerText)).InnerText
                        Else
                            rvalues(i) = cell.CellValue.InnerText
                        End If
                    End If
                End If
            Next
            ' Each row becomes one level rule: name from column G, rule file from column E and
            ' critical text from column D; its RuleDataList stays empty until LoadRuleFiles runs.
            Dim levelRule As ECSO_LevelRuleData = New ECSO_LevelRuleData()
            levelRule.LevelName = rvalues(6)
            levelRule.RuleFileName = rvalues(4)
            levelRule.CriticalLevel = rvalues(3)
            rdata.LevelRuleData.Add(levelRule)
        Next
        Return rdata
    End Function
#End Region
End Class

Public Class clsLayerList
    Public layerList As Dictionary(Of String, clsLayer)
End Class

''' <summary>
''' One Rule_Level row's layer; every field is the cell's raw text, with "" for an empty cell,
''' including critical, weight and plot.
''' </summary>
Public Class clsLayer
    Public layerName As String
    Public critical As String
    Public color As String
    Public weight As String
    Public description As String
    Public plot As String
    Public linestyle As String
    Public linetype As String
    Public library As String
    Public plotstyle As String
    Public platform As String
End Class

''' <summary>
''' The list starts empty and is filled by LoadRuleLevels.
''' </summary>
Public Class ECSO_LevelRulesFileData
    Private m_levelRuleData As List(Of ECSO_LevelRuleData) = New List(Of ECSO_LevelRuleData)()
    Public Property LevelRuleData As List(Of ECSO_LevelRuleData)
        Get
            Return m_levelRuleData
        End Get
        Set(value As List(Of ECSO_LevelRuleData))
            m_levelRuleData = value
        End Set
    End Property
End Class
''' <summary>
''' Class is the response data for a level rule.
''' </summary>
Public Class ECSO_LevelRuleData
    Private m_levelName As String = ""
    Private m_ruleFileName As String = ""
    ''' <summary>
    ''' Text of Rule_Level column D, kept as text rather than a Boolean.
    ''' </summary>
    Private m_levelCritical As String = ""
    ''' <summary>
    ''' Starts empty; LoadRuleFiles appends one entry for each matching Rule_Filename row.
    ''' </summary>
    Private m_ruleDataList As List(Of ECSO_RuleData) = New List(Of ECSO_RuleData)()
    Public Property LevelName As String
        Get
            Return m_levelName
        End Get
        Set(value As String)
            m_levelName = value
        End Set
    End Property
    Public Property RuleFileName As String
        Get
            Return m_ruleFileName
        End Get
        Set(value As String)
            m_ruleFileName = value
        End Set
    End Property
    'Critical Level 
    Public Property CriticalLevel As String
        Get
            Return m_levelCritical
        End Get
        Set(value As String)
            m_levelCritical = value
        End Set
    End Property
    Public Property RuleDataList As List(Of ECSO_RuleData)
        Get
            Return m_ruleDataList
        End Get
        Set(value As List(Of ECSO_RuleData))
            m_ruleDataList = value
        End Set
    End Property
End Class
''' <summary>
''' Class is the response data for a file rule.
''' </summary>
Public Class ECSO_RuleData
    Private m_ruleFile As String = ""
    Private m_fileFormat As String = ""
    Private m_description As String = ""
    ''' <summary>
    ''' Set by LoadRuleFiles when the row's Design Standard ID is filled.
    ''' </summary>
    Private m_isCritical As Boolean = False

    'Rule File (name)
    Public Property RuleFile As String
        Get
            Return m_ruleFile
        End Get
        Set(value As String)
            m_ruleFile = value
        End Set
    End Property
    'File Format 
    Public Property FileFormat As String
        Get
            Return m_fileFormat
        End Get
        Set(value As String)
            m_fileFormat = value
        End Set
    End Property
    Public Property Description As String
        Get
            Return m_description
        End Get
        Set(value As String)
            m_description = value
        End Set
    End Property
    ''' <summary>
    ''' Stays False unless the Rule_Filename row had a Design Standard ID.
    ''' </summary>
    Public Property IsCritical As Boolean
        Get
            Return m_isCritical
        End Get
        Set(value As Boolean)
            m_isCritical = value
        End Set
    End Property
End Class
