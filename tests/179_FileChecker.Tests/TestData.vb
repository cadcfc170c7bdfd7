Imports System.IO
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet

' Input made for the program: a server folder (the one FDOTSS4_SERVER names) with the standard
' folder template and the compliance workbook, and a project folder to check.
Public Class TestData
    Implements IDisposable

    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "fc_" & Guid.NewGuid().ToString("N").Substring(0, 12))
    Public ReadOnly Server As String
    Public ReadOnly Project As String
    Public ReadOnly Home As String

    Public Sub New()
        Server = Path.Combine(Root, "server")
        Project = Path.Combine(Root, "prj1")
        Home = Path.Combine(Root, "home")
        Directory.CreateDirectory(Path.Combine(Home, "tmp"))
        ' The folder template: its folders are the standard ones.
        For Each d As String In {"_meta_info", "roadway/eng_data", "drainage/eng_data", "structures"}
            Directory.CreateDirectory(Path.Combine(Server, "PROJECT_TEMPLATE", d))
        Next
        Directory.CreateDirectory(Path.Combine(Server, "APPS", "ustnQCInspector"))
        WriteWorkbook(Path.Combine(Server, "APPS", "ustnQCInspector", "MasterStandards.xlsx"),
                      {"X", "roadway", "", "rdplan", "default", "Roadway plan sheets", "", "", ""},
                      {"", "drainage", "", "drxs", "default", "Drainage cross sections", "", "", ""})
    End Sub

    Public Function WriteFile(relative As String, text As String) As String
        Dim p As String = Path.Combine(Project, relative)
        Directory.CreateDirectory(Path.GetDirectoryName(p))
        File.WriteAllText(p, text)
        Return p
    End Function

    ''' <summary>
    ''' The project: standard folders (drainage\eng_data and structures missing), a non-standard
    ''' folder with a space in its name, design files that match a rule of their folder, of another
    ''' folder, or none, a QC report, an empty file and one file name twice.
    ''' </summary>
    Public Sub MakeProject()
        Directory.CreateDirectory(Path.Combine(Project, "_meta_info"))
        Directory.CreateDirectory(Path.Combine(Project, "drainage"))
        WriteFile("roadway/rdplan01.dgn", "plan sheet 1")
        WriteFile("roadway/drxs01.dgn", "cross sections")
        WriteFile("roadway/xyz1.dgn", "other")
        WriteFile("roadway/notes.txt", "notes")
        WriteFile("drainage/notes.txt", "other notes")
        WriteFile("drainage/empty.txt", "")
        WriteFile("temp stuff/keep.txt", "keep")
        WriteFile("roadway/eng_data/qcreport.txt", String.Join(vbCrLf, {
            "QCReport Hashcode: 00",
            "",
            "PELTELIN QCInspector Status Report",
            "",
            "Report Date: 3/8/2024",
            "",
            "Report Run By: tester",
            "",
            "Filename: C:\Projects\prj1\roadway\rdplan01.dgn",
            "QC Status: Passed",
            "Compliance: 97%",
            "Rule: roadway.rules",
            "Last Modified date: 3/7/2024 9:05:02 PM",
            "Last Modified by: tester",
            "SHA Hashcode: 00",
            "",
            "Filename: C:\Projects\prj1\roadway\xyz1.dgn",
            "QC Status: Failed",
            "Compliance: 60%",
            "Rule: roadway.rules",
            "Last Modified date: 3/7/2024 9:05:02 PM",
            "Last Modified by: tester",
            "SHA Hashcode: 00",
            ""}))
    End Sub

    ' SHA-1 as the program writes it: upper-case hex in groups of eight digits joined by "-".
    Public Shared Function Sha(file As String) As String
        Dim hash() As Byte
        Using s As Stream = System.IO.File.OpenRead(file), sha1 As New System.Security.Cryptography.SHA1Managed()
            hash = sha1.ComputeHash(s)
        End Using
        Dim hex As String = String.Concat(hash.Select(Function(b) b.ToString("X2")))
        Return String.Join("-", Enumerable.Range(0, 5).Select(Function(i) hex.Substring(i * 8, 8)))
    End Function

    ''' <summary>
    ''' The delivery files in _meta_info: a manifest listing rdplan01.dgn (its SHA-1), xyz1.dgn (a
    ''' wrong SHA-1) and gone.dgn (not on disk), and the signature file pe1234.xml signing
    ''' rdplan01.dgn.
    ''' </summary>
    Public Sub MakeDelivery()
        Dim plan As String = Path.Combine(Project, "roadway", "rdplan01.dgn")
        WriteFile("_meta_info/pe1234.xml",
            "<Signature><Header><Processed><Time>10:00</Time><Date>3/8/2024</Date></Processed>" &
            "<Professional><Type>PE</Type><Number>1234</Number><Name>Jane Doe</Name></Professional><Description>Roadway</Description></Header>" &
            "<Project.Files><File><URL>roadway/rdplan01.dgn</URL><SHA-1>" & Sha(plan) & "</SHA-1></File></Project.Files></Signature>")
        WriteFile("_meta_info/manifest.xml",
            "<Manifest><Header><ProjectID.File><URL>_meta_info/projectid.xml</URL><PeddsKey>K1</PeddsKey></ProjectID.File>" &
            "<Signature.Files><File><URL>_meta_info/pe1234.xml</URL><SHA-1>" & Sha(Path.Combine(Project, "_meta_info", "pe1234.xml")) & "</SHA-1></File></Signature.Files>" &
            "<Processed><By><Name>Jane Doe</Name><Title>PE</Title></By><Date>3/8/2024</Date><Time>10:00</Time><Description>Plans</Description></Processed></Header>" &
            "<Project.Files>" &
            "<File><URL>roadway/rdplan01.dgn</URL><SHA-1>" & Sha(plan) & "</SHA-1></File>" &
            "<File><URL>roadway/xyz1.dgn</URL><SHA-1>00000000-00000000-00000000-00000000-00000000</SHA-1></File>" &
            "<File><URL>roadway/gone.dgn</URL><SHA-1>00000000-00000000-00000000-00000000-00000000</SHA-1></File>" &
            "</Project.Files></Manifest>")
    End Sub

    ''' <summary>
    ''' The sheet indexes of a classic delivery: Index.xml (roadway\rdplan01.dgn holds sheet 7 of
    ''' component 1), its plot file under roadway\eng_data (named by the old convention), and
    ''' ProjectIndex.xml delivering that plot file and one that exists nowhere. The delivered
    ''' plot file is named as the program builds it (folder of the design file, then
    ''' "eng_data\" and the name, joined by the system's Path.Combine).
    ''' </summary>
    Public Sub MakeSheetIndex()
        WriteFile("roadway/eng_data/000100070rdplan01.PS", "%!PS")
        Dim components As String = "<ComponentMetadata primary_component=""1""><Components><Component ref_id=""1"" name=""Roadway Plans"" /></Components></ComponentMetadata>"
        WriteFile("Index.xml",
            "<ProjectAttributes>" & components &
            "<FolderData NAME=""roadway""><AttributeInfo NAME=""roadway/rdplan01.dgn""><DgnMetadata>" &
            "<FileLocation><FileName>rdplan01.dgn</FileName></FileLocation>" &
            "<Models active=""Default""><Model name=""Default""><ReferenceFiles><ReferenceFile>rdtopo01.dgn</ReferenceFile></ReferenceFiles></Model></Models>" &
            "<SheetMetadata><Plot>Yes</Plot><SheetNumber>7</SheetNumber><SheetRevision>0</SheetRevision>" &
            "<SheetDescription>Plan sheet</SheetDescription><SheetComponent sequence=""1"">Roadway Plans</SheetComponent></SheetMetadata>" &
            "</DgnMetadata></AttributeInfo>" &
            "<AttributeInfo NAME=""roadway/rdxs01.dgn""><DgnMetadata><FileLocation><FileName>rdxs01.dgn</FileName></FileLocation></DgnMetadata></AttributeInfo>" &
            "</FolderData></ProjectAttributes>")
        WriteFile("ProjectIndex.xml",
            "<PROJECT PATH="""" SUPPORT="""">" & components &
            "<FileSheetInfo><Discipline>roadway</Discipline><Path>roadway</Path><Name>rdplan01</Name><Extension>dgn</Extension>" &
            "<SheetInfo><Number>7</Number><NumberOrder>7</NumberOrder><SheetOrder>1</SheetOrder><Complete>Plan</Complete>" &
            "<Postscript>" & Path.Combine("roadway", "eng_data\000100070rdplan01.PS") & "</Postscript></SheetInfo></FileSheetInfo>" &
            "<FileSheetInfo><Discipline>roadway</Discipline><Path>roadway</Path><Name>rdprof01</Name><Extension>dgn</Extension>" &
            "<SheetInfo><Number>8</Number><NumberOrder>8</NumberOrder><SheetOrder>1</SheetOrder><Complete>Profile</Complete>" &
            "<Postscript>" & Path.Combine("roadway", "eng_data\000100080rdprof01.PS") & "</Postscript></SheetInfo></FileSheetInfo>" &
            "</PROJECT>")
    End Sub

    ''' <summary>
    ''' A classic delivery whose rdplan01.dgn holds sheets 7 and 8, both delivered in one
    ''' ProjectIndex.xml entry, and whose rdxs01.dgn holds a sheet without a number; a third
    ''' delivered plot file, on disk, is in no Index.xml sheet.
    ''' </summary>
    Public Sub MakeTwoSheetIndex()
        For Each n As String In {"000100070rdplan01.PS", "000100080rdplan01.PS", "000100090rdprof01.PS"}
            WriteFile("roadway/eng_data/" & n, "%!PS")
        Next
        Dim components As String = "<ComponentMetadata primary_component=""1""><Components><Component ref_id=""1"" name=""Roadway Plans"" /></Components></ComponentMetadata>"
        Dim sheet As String = "<SheetMetadata><Plot>Yes</Plot><SheetNumber>{0}</SheetNumber><SheetDescription>Sheet {0}</SheetDescription><SheetComponent sequence=""1"">Roadway Plans</SheetComponent></SheetMetadata>"
        WriteFile("Index.xml",
            "<ProjectAttributes>" & components & "<FolderData NAME=""roadway"">" &
            "<AttributeInfo NAME=""roadway/rdplan01.dgn""><DgnMetadata><FileLocation><FileName>rdplan01.dgn</FileName></FileLocation>" &
            String.Format(sheet, 7) & String.Format(sheet, 8) & "</DgnMetadata></AttributeInfo>" &
            "<AttributeInfo NAME=""roadway/rdxs01.dgn""><DgnMetadata><FileLocation><FileName>rdxs01.dgn</FileName></FileLocation>" &
            "<SheetMetadata><Plot>Yes</Plot></SheetMetadata></DgnMetadata></AttributeInfo>" &
            "</FolderData></ProjectAttributes>")
        Dim info As String = "<SheetInfo><Number>{0}</Number><NumberOrder>{0}</NumberOrder><SheetOrder>1</SheetOrder><Complete>Sheet</Complete><Postscript>{1}</Postscript></SheetInfo>"
        WriteFile("ProjectIndex.xml",
            "<PROJECT PATH="""" SUPPORT="""">" & components &
            "<FileSheetInfo><Discipline>roadway</Discipline><Path>roadway</Path><Name>rdplan01</Name><Extension>dgn</Extension>" &
            String.Format(info, 7, Path.Combine("roadway", "eng_data\000100070rdplan01.PS")) &
            String.Format(info, 8, Path.Combine("roadway", "eng_data\000100080rdplan01.PS")) & "</FileSheetInfo>" &
            "<FileSheetInfo><Discipline>roadway</Discipline><Path>roadway</Path><Name>rdprof01</Name><Extension>dgn</Extension>" &
            String.Format(info, 9, Path.Combine("roadway", "eng_data\000100090rdprof01.PS")) & "</FileSheetInfo>" &
            "</PROJECT>")
    End Sub

    ' The sheet "Rule_Filename": a header row, then one row per rule (critical, discipline, -,
    ' name, model, description, -, -, obsolete), every cell a shared string.
    Private Shared Sub WriteWorkbook(file As String, ParamArray rules As String()())
        Using doc As SpreadsheetDocument = SpreadsheetDocument.Create(file, SpreadsheetDocumentType.Workbook)
            Dim wb As WorkbookPart = doc.AddWorkbookPart()
            wb.Workbook = New Workbook()
            Dim ws As WorksheetPart = wb.AddNewPart(Of WorksheetPart)()
            Dim data As New SheetData()
            ws.Worksheet = New Worksheet(data)
            Dim sst As SharedStringTablePart = wb.AddNewPart(Of SharedStringTablePart)()
            sst.SharedStringTable = New SharedStringTable()
            Dim rowIndex As UInteger = 1
            Dim stringIndex As Integer = 0
            Dim all As New List(Of String())
            all.Add({"Critical", "Discipline", "", "Name", "Model", "Description", "", "", "Obsolete"})
            all.AddRange(rules)
            For Each values As String() In all
                Dim row As New Row() With {.RowIndex = rowIndex}
                For Each v As String In values
                    sst.SharedStringTable.AppendChild(New SharedStringItem(New Text(v)))
                    row.AppendChild(New Cell() With {.DataType = CellValues.SharedString, .CellValue = New CellValue(stringIndex.ToString())})
                    stringIndex += 1
                Next
                data.AppendChild(row)
                rowIndex += 1UI
            Next
            wb.Workbook.AppendChild(New Sheets(New DocumentFormat.OpenXml.Spreadsheet.Sheet() With {.Id = wb.GetIdOfPart(ws), .SheetId = 1UI, .Name = "Rule_Filename"}))
            wb.Workbook.Save()
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Directory.Delete(Root, True)
        Catch
        End Try
    End Sub

End Class
