' Reads an Excel control workbook with the Open XML SDK and turns the sheet named rule_filename
' into file-creation records grouped first by discipline and then by file group. The constructor
' calls ReadControlFile, which finds that sheet and hands it to loadSheet. loadSheet reads columns
' A to M of each data row through GetCellAtColumn, builds a ControlFileRecord and passes accepted
' rows to AddRecord, which files them under the matching discipline and group. The result ends up
' in ControlFileObj as discipline keys, each holding a ControlFileGroup of group-name keys and
' ControlFileRecordList values.
Imports DocumentFormat.OpenXml.Spreadsheet
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml
Imports System.IO.FileInfo

Public Class ControlFile
    ''' <summary>
    ''' Stays Nothing when the filename is empty, the file does not exist, no sheet is named
    ''' rule_filename, or reading fails.
    ''' </summary>
    Public ControlFileObj As List(Of KeyValuePair(Of String, ControlFileGroup)) = Nothing

    Public Sub New(filename As String)
        Try
            If filename <> "" Then
                Dim fInfo As New IO.FileInfo(filename)
                If fInfo.Exists Then
                    ' The field is passed ByRef, so ReadControlFile assigns the parsed list
                    ' straight into ControlFileObj.
                    Call ReadControlFile(filename, ControlFileObj)
                End If
            End If
        Catch ex As Exception
            ' Any open or parse failure ends here, and ControlFileObj keeps its earlier value.
            MsgBox("Exception: Filename " & filename & " not in valid format" & vbLf & ex.Message)
        End Try
    End Sub

    Private Function ReadControlFile(filename As String, ByRef ctrlist As List(Of KeyValuePair(Of String, ControlFileGroup))) As Boolean
        Dim ctrlTab As New KeyValuePair(Of String, ControlFileTab)
        Using ssDoc As DocumentFormat.OpenXml.Packaging.SpreadsheetDocument = DocumentFormat.OpenXml.Packaging.SpreadsheetDocument.Open(filename, False)
            Dim wbPart As WorkbookPart = ssDoc.WorkbookPart
            Dim wb As Workbook = ssDoc.WorkbookPart.Workbook
            ' Text cells typed as SharedString hold only an index into this table, so loadSheet
            ' needs it to recover their text.
            Dim _sharedStrings As DocumentFormat.OpenXml.Spreadsheet.SharedStringTable = ssDoc.WorkbookPart.SharedStringTablePart.SharedStringTable
            Dim controllist As List(Of KeyValuePair(Of String, ControlFileGroup)) = New List(Of KeyValuePair(Of String, ControlFileGroup))()
            Dim sheets As IEnumerable(Of Sheet) = wb.Descendants(Of Sheet)()
            Dim sheetList As Sheets = ssDoc.WorkbookPart.Workbook.GetFirstChild(Of Sheets)()
            For Each child In sheetList
                Dim sheet As Sheet = CType(child, Sheet)

                ' The name is matched without regard to case, so Rule_FileName also qualifies.
                If (CStr(sheet.Name)).ToString().ToLower() = "rule_filename" Then
                    Dim sheetName As String = CType(sheet.Name, String)
                    ' The sheet entry gives only a relationship id, and the worksheet part holding
                    ' the rows is found through it.
                    Dim relationshipID As String = sheets.First(Function(sh) CStr(sh.Name) = sheetName).Id
                    Dim worksheetPart As WorksheetPart = CType(ssDoc.WorkbookPart.GetPartById(relationshipID), WorksheetPart)
                    Dim cgroup As ControlFileGroup = New ControlFileGroup()

                    ' Each matching sheet replaces ctrlist rather than adding to it.
                    ctrlist = loadSheet(worksheetPart.Worksheet, _sharedStrings)

                End If
            Next
        End Using
        ' The return value is True on every path that reaches here; the result travels through
        ' ctrlist.
        Return True
    End Function

    Private Function loadSheet(ws As Worksheet, sharedStrings As SharedStringTable) As List(Of KeyValuePair(Of String, ControlFileGroup))
        Dim disciplineList As List(Of KeyValuePair(Of String, ControlFileGroup)) = New List(Of KeyValuePair(Of String, ControlFileGroup))()
        Dim cftab As ControlFileTab = New ControlFileTab()
        Dim filegroupName As String = "" 'variable for holding current filegroup name
        Dim rows As IEnumerable(Of DocumentFormat.OpenXml.Spreadsheet.Row) = ws.Descendants(Of DocumentFormat.OpenXml.Spreadsheet.Row).[Select](Function(row) CType(row, DocumentFormat.OpenXml.Spreadsheet.Row))
        Dim emptycount As Integer = 0
        Dim firstRow As Boolean = True 'first row is the header
        ' The first row is a header and is skipped. Once more than five rows in a row have no
        ' cells, reading stops at the next row.
        For Each _row In rows
            If firstRow Then
                firstRow = False
                Continue For
            End If
            If emptycount > 5 Then
                Exit For
            End If
            ' Indexes 0 to 12 stand for columns A to M.
            Dim colvalues(12) As String
            For i = 0 To 12
                ' Cells are taken by their column, so a blank cell left out of the file
                ' leaves only its own value empty.
                Dim cell As Cell = GetCellAtColumn(_row, i)
                ' A row with no cell elements counts as empty and leaves colvalues(0) as Nothing,
                ' so the check below skips it. A row with any cell resets the count.
                If i = 0 AndAlso _row.ElementAtOrDefault(0) Is Nothing Then
                    emptycount += 1
                    Exit For
                Else
                    emptycount = 0
                End If
                colvalues(i) = ""
                Try
                    If cell IsNot Nothing Then
                        If cell.DataType IsNot Nothing AndAlso cell.DataType.Value = CellValues.SharedString Then
                            ' For example, a SharedString cell whose value is 3 takes the fourth
                            ' item of the table.
                            colvalues(i) = sharedStrings.ChildElements(Integer.Parse(cell.CellValue.InnerText)).InnerText.Trim()
                        Else
                            If cell.CellValue IsNot Nothing Then
                                colvalues(i) = cell.CellValue.InnerText.Trim()
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' If a value cannot be read, a message is shown and that column stays as an
                    ' empty string.
                    MsgBox(ex.Message)
                End Try
            Next
            If colvalues(0) Is Nothing Then
                Continue For
            End If

            Try
                Dim discipline As String = colvalues.GetValue(10)
                Dim groupname As String = colvalues.GetValue(11)
                Dim record As New ControlFileRecord
                record.Description = colvalues.GetValue(5)

                record.Template = colvalues.GetValue(9)
                record.Seed = colvalues.GetValue(7)
                ' For example, "*_Design*" becomes "_Design".
                record.BaseFilename = colvalues.GetValue(3).Replace("*", "") 'remove all *

                record.DefaultFolder = colvalues.GetValue(1)
                ' Column E always overwrites the "Default" model, so an empty cell leaves the
                ' model empty.
                record.model = colvalues.GetValue(4)
                record.keyinString = colvalues.GetValue(12)
                record.rule = colvalues.GetValue(6)

                Dim tmp As String = colvalues.GetValue(8)
                If (tmp = "" AndAlso discipline <> "" AndAlso groupname <> "" AndAlso record.Template <> "") And record.BaseFilename <> "" Then
                    AddRecord(disciplineList, discipline, groupname, record)
                End If

            Catch ex As Exception
                Dim dpp As Integer = 0
                ' An exception here makes the whole sheet yield Nothing, dropping the rows already
                ' collected.
                Return Nothing
            End Try
        Next

        Return disciplineList
    End Function

    ''' <summary>
    ''' The cell of column col (A is 0) by its reference letter; a row whose cells hold no
    ''' reference goes by position.
    ''' </summary>
    Private Function GetCellAtColumn(r As Row, col As Integer) As Cell
        ' If no cell in the row carries a reference, the column index is used as a plain position.
        If Not r.Elements(Of Cell)().Any(Function(c) c.CellReference IsNot Nothing) Then Return r.ElementAtOrDefault(col)
        ' Trailing row digits are stripped, so "C12" becomes "C" and matches col 2. Only
        ' single-letter columns A to M can match.
        Return r.Elements(Of Cell)().FirstOrDefault(Function(c) c.CellReference IsNot Nothing AndAlso c.CellReference.Value.TrimEnd("0123456789".ToCharArray()) = ChrW(65 + col))
    End Function

    ''' <summary>
    ''' Discipline and group names match without regard to case. The stored key keeps the spelling
    ''' of the first row that created it.
    ''' </summary>
    Private Sub AddRecord(ByRef disciplineList As List(Of KeyValuePair(Of String, ControlFileGroup)), discipline As String, filegroup As String, record As ControlFileRecord)
        If disciplineList IsNot Nothing Then
            Dim update As Boolean = False
            Dim targetDiscipline As New ControlFileGroup
            For Each kv As KeyValuePair(Of String, ControlFileGroup) In disciplineList
                If kv.Key.ToLower() = discipline.ToLower() Then
                    update = True
                    targetDiscipline = kv.Value
                End If
            Next

            If update Then
                Dim found As Boolean = False
                Dim grouplist As New ControlFileRecordList
                ' The pair's Value is an object reference, so adding to grouplist below changes
                ' the list already stored under the discipline.
                For Each kv As KeyValuePair(Of String, ControlFileRecordList) In targetDiscipline.ControlFileGroupList
                    If kv.Key.ToLower = filegroup.ToLower Then
                        found = True
                        grouplist = kv.Value
                    End If
                Next

                If found Then 'add to exiting group
                    grouplist.Records.Add(record)
                Else
                    Dim grl As New ControlFileRecordList
                    grl.Records.Add(record)
                    Dim tmpPair = New KeyValuePair(Of String, ControlFileRecordList)(filegroup, grl)
                    targetDiscipline.ControlFileGroupList.Add(tmpPair)
                End If

            Else 'No discipline exit so create a new
                ' A new discipline starts with one group that holds this record.
                Dim tmplist As New ControlFileRecordList
                tmplist.Records.Add(record)
                Dim cgroup As New ControlFileGroup
                Dim tmpPair = New KeyValuePair(Of String, ControlFileRecordList)(filegroup, tmplist)
                cgroup.ControlFileGroupList.Add(tmpPair)
                Dim tmpPair2 = New KeyValuePair(Of String, ControlFileGroup)(discipline, cgroup)
                disciplineList.Add(tmpPair2)
            End If
        End If
    End Sub
End Class

Public Class ControlFileTab
    Public ControlFileEntryList As KeyValuePair(Of String, ControlFileGroup) = Nothing
    Public Sub New()
        ControlFileEntryList = New KeyValuePair(Of String, ControlFileGroup)()
    End Sub
End Class

Public Class ControlFileGroup
    ''' <summary>
    ''' Keys are group names; AddRecord adds a new key only when no existing key matches without
    ''' regard to case.
    ''' </summary>
    Public ControlFileGroupList As New List(Of KeyValuePair(Of String, ControlFileRecordList)) 'group name as key

    Public Sub New()
        ControlFileGroupList = New List(Of KeyValuePair(Of String, ControlFileRecordList))()
    End Sub
End Class

Public Class ControlFileRecordList
    Public Records As New List(Of ControlFileRecord)
End Class

Public Class ControlFileRecord
    Public Description As String = ""
    Public Seed As String = ""
    Public Template As String = ""
    Public BaseFilename As String = ""
    Public DefaultFolder As String = ""
    Public model As String = "Default"
    Public keyinString As String = ""
    Public rule As String = ""
End Class
