Imports System.IO
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports QCStandards
Imports Xunit

Public Class ComplianceDataTests

    ''' <summary>
    ''' The field is shared, so all tests in the class use one folder, created once by the shared
    ''' constructor.
    ''' </summary>
    Private Shared ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "t207_" & Guid.NewGuid().ToString("N"))

    ''' <summary>
    ''' A shared constructor runs once, before the class is first used, so the master rules are
    ''' loaded before any test asks for one.
    ''' </summary>
    Shared Sub New()
        Directory.CreateDirectory(Dir)
        ' The rules live in shared lists; the embedded master workbook is loaded once for all tests.
        ComplianceData.LoadComplianceDataXSLX(Path.Combine(Dir, "none.xlsx"))
    End Sub

    ''' <summary>Writes a workbook with one sheet of rule rows (shared-string cells), row 1 a header.</summary>
    Private Shared Function Workbook(sheetName As String, ParamArray rows As String()()) As String
        ' Each call gets a new GUID file name, so workbooks written by different tests never
        ' overwrite each other.
        Dim file = Path.Combine(Dir, Guid.NewGuid().ToString("N") & ".xlsx")
        Using doc = SpreadsheetDocument.Create(file, SpreadsheetDocumentType.Workbook)
            Dim wbPart = doc.AddWorkbookPart()
            wbPart.Workbook = New Workbook()
            Dim sst = wbPart.AddNewPart(Of SharedStringTablePart)()
            sst.SharedStringTable = New SharedStringTable()
            Dim wsPart = wbPart.AddNewPart(Of WorksheetPart)()
            Dim data = New SheetData()
            ' index counts across all rows, so each cell's value is its string's position in the
            ' shared string table. For example, the nine header strings take 0 to 8, and the first
            ' data row's first cell refers to 9.
            Dim index = 0
            Dim rowIndex As UInteger = 1
            ' A nine-column header row is put ahead of the given rows, so every data row needs
            ' nine values to line up. Columns seven and eight are blank, and Obsolete is ninth.
            For Each values In (New String()() {New String() {"Critical", "Discipline", "Group", "Rule", "Model", "Description", "", "", "Obsolete"}}).Concat(rows)
                Dim row = New Row() With {.RowIndex = rowIndex}
                For Each v In values
                    sst.SharedStringTable.AppendChild(New SharedStringItem(New Text(v)))
                    ' A shared-string cell stores the table index as its value, not the text
                    ' itself.
                    row.AppendChild(New Cell() With {.DataType = CellValues.SharedString, .CellValue = New CellValue(index.ToString())})
                    index += 1
                Next
                data.AppendChild(row)
                rowIndex += 1UI
            Next
            wsPart.Worksheet = New Worksheet(data)
            ' The sheet is linked to its part through the relationship id from GetIdOfPart. Its
            ' name must be "Rule_Filename" for the loader, as WorkbookWithoutTheRuleSheet_Throws
            ' shows. Disposing the document at End Using saves the package.
            wbPart.Workbook.AppendChild(New Sheets(New Sheet() With {.Id = wbPart.GetIdOfPart(wsPart), .SheetId = 1UI, .Name = sheetName}))
        End Using
        Return file
    End Function

    <Fact>
    Public Sub MasterWorkbook_IsLoadedWhenNoFileIsGiven_AndFindsRulesByPrefix()
        ' The result is True even though missing.xlsx does not exist, because the embedded master
        ' workbook is used instead.
        Assert.True(ComplianceData.LoadComplianceDataXSLX(Path.Combine(Dir, "missing.xlsx")))

        ' The folder name ("roadway") picks the discipline, and the file name is matched against
        ' rule names. Here PLANRD01.dgn finds the rule named "planrd", so the match ignores case.
        Dim rule = ComplianceData.FindDescriptionData(Path.Combine(Dir, "roadway", "PLANRD01.dgn"), False)
        Assert.NotNull(rule)
        Assert.Equal("planrd", rule.Name)
        Assert.True(rule.isCritical)
        Assert.Equal(95, rule.CompThreshold)
        Assert.Equal("Roadway plan sheets", rule.Description)

        ' Rules differ in threshold: DSGNRD gives 80 where PLANRD gives 95.
        Dim design = ComplianceData.FindDescriptionData(Path.Combine(Dir, "roadway", "DSGNRD_corridor.dgn"), False)
        Assert.Equal(80, design.CompThreshold)
        Assert.True(ComplianceData.FindDescriptionData(Path.Combine(Dir, "roadway", "KEYMAP.dgn"), False).isObsolete)
    End Sub

    <Fact>
    Public Sub FindDescriptionData_KeepsToTheFolderDisciplineUnlessAllAreAsked()
        ' PLANRD belongs to roadway, so from the drainage folder it is found only when the second
        ' argument is True.
        Assert.Null(ComplianceData.FindDescriptionData(Path.Combine(Dir, "drainage", "PLANRD01.dgn"), False))
        Assert.NotNull(ComplianceData.FindDescriptionData(Path.Combine(Dir, "drainage", "PLANRD01.dgn"), True))
        ' "b#" rules match names with a leading sheet prefix; blank disciplines are roadway.
        Assert.Equal("plandr", ComplianceData.FindDescriptionData(Path.Combine(Dir, "drainage", "B1PLANDR.dgn"), False).Name)
        Assert.Equal("cm_", ComplianceData.FindDescriptionData(Path.Combine(Dir, "roadway", "cm_.dgn"), False).Name)
        ' A file name that matches no rule gives Nothing even when all disciplines are searched.
        Assert.Null(ComplianceData.FindDescriptionData(Path.Combine(Dir, "roadway", "abc.dgn"), True))
    End Sub

    <Fact>
    Public Sub WorkbookFile_AddsItsRules()
        ' The trailing * in "SIGNPL*" is the file-name pattern. The blank first column makes the
        ' rule non-critical.
        Dim file = Workbook("Rule_Filename", New String() {"", "signing", "Plans", "SIGNPL*", "Sheet", "Signing plans", "", "", ""})
        Assert.True(ComplianceData.LoadComplianceDataXSLX(file))

        Dim rule = ComplianceData.FindDescriptionData(Path.Combine(Dir, "signing", "SIGNPL03.dgn"), False)
        Assert.Equal("Signing plans", rule.Description)
        ' The new rule's discipline from column two now appears in Filenames.
        Assert.True(ComplianceData.Filenames.Contains("signing"))
    End Sub

    <Fact>
    Public Sub WorkbookFile_ReadsInlineStringCells_AndTheRowsAfterThem()
        Dim file = Workbook("Rule_Filename", New String() {"", "striping", "Plans", "STRPPL*", "Sheet", "", "", "", ""},
                            New String() {"", "striping", "Plans", "STRPDT*", "Sheet", "Striping details", "", "", ""})
        ' The first rule's description is typed as an inline string, which holds no cell value.
        Using doc = SpreadsheetDocument.Open(file, True)
            ' ElementAt(1) is the first data row after the header, and ElementAt(5) is its sixth
            ' cell, the Description column.
            Dim cell = doc.WorkbookPart.WorksheetParts.First().Worksheet.Descendants(Of Row)().ElementAt(1).Elements(Of Cell)().ElementAt(5)
            cell.DataType = CellValues.InlineString
            ' The cell keeps its text in InlineString instead of a CellValue. Opening with True as
            ' the second argument makes the edit save when the Using ends.
            cell.CellValue = Nothing
            cell.InlineString = New InlineString(New Text("Striping plans"))
        End Using
        Assert.True(ComplianceData.LoadComplianceDataXSLX(file))

        Assert.Equal("Striping plans", ComplianceData.FindDescriptionData(Path.Combine(Dir, "striping", "STRPPL01.dgn"), False).Description)
        ' The row after the inline-string cell is still loaded, so that cell does not stop the
        ' reading.
        Assert.Equal("Striping details", ComplianceData.FindDescriptionData(Path.Combine(Dir, "striping", "STRPDT01.dgn"), False).Description)
    End Sub

    <Fact>
    Public Sub WorkbookWithoutTheRuleSheet_Throws()
        Dim file = Workbook("Other", New String() {"", "roadway", "", "XYZ*", "", "", "", "", ""})
        Assert.Throws(Of InvalidOperationException)(Function() ComplianceData.LoadComplianceDataXSLX(file))
    End Sub

    <Fact>
    Public Sub Thresholds_CompareThePercentages()
        Dim critical As New ComplianceData("x") With {.CompThreshold = 95}
        ' With a threshold of 95, "94.5%" returns True and "96%" returns False. The percent sign
        ' is part of the input string.
        Assert.True(critical.CompThresholdMet("94.5%"))
        Assert.False(critical.CompThresholdMet("96%"))
        Dim unchecked As New ComplianceData("y") With {.CompThreshold = -1}
        ' A threshold of -1 returns False even for "0%".
        Assert.False(unchecked.CompThresholdMet("0%"))
        ' AddedThresholdMet, on the same threshold-95 object, returns True for "1.5%" and False
        ' for "0%".
        Assert.True(critical.AddedThresholdMet("1.5%"))
        Assert.False(critical.AddedThresholdMet("0%"))
    End Sub

End Class
