Imports System.IO
Imports KeySheetIndexLib
Imports Xunit

' One class: KeysheetData keeps its components in a Shared field, so these tests must not run side by side.
Public Class KeySheetIndexTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own temporary folder, because xUnit builds a new instance of this class
    ''' for every test.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "ksi_" & Guid.NewGuid().ToString("N"))

    ''' <summary>
    ''' The Shared components are cleared before every test, so a title can only come from the index
    ''' that this test reads.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(dir)
        KeysheetData.Components = Nothing
    End Sub

    ''' <summary>
    ''' Cleanup failures are swallowed, so a file that is still open does not fail a test that has
    ''' already passed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Directory.Delete(dir, True)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' NumberOrder always repeats the sheet number. In the first test, sheets with order "2" land
    ''' under the component whose ref_id is 2.
    ''' </summary>
    Private Function Sheet(num As String, order As String, complete As String) As String
        Return "<SheetInfo><Number>" & num & "</Number><NumberOrder>" & num & "</NumberOrder><SheetOrder>" & order &
               "</SheetOrder><Complete>" & complete & "</Complete></SheetInfo>"
    End Function

    ''' <summary>
    ''' Every call rewrites the same ProjectIndex.xml, whose header always declares components 1 and
    ''' 2. The body goes after the ComponentMetadata.
    ''' </summary>
    Private Function WriteIndex(body As String) As String
        Dim f As String = Path.Combine(dir, "ProjectIndex.xml")
        File.WriteAllText(f, "<?xml version=""1.0""?>" &
            "<PROJECT PATH=""C:\p"" SUPPORT=""x"">" &
            "<ComponentMetadata primary_component=""1""><Components>" &
            "<Component ref_id=""1"" name=""Roadway Plans"" /><Component ref_id=""2"" name=""Signing and Pavement Marking Plans"" />" &
            "</Components></ComponentMetadata>" & body & "</PROJECT>")
        Return f
    End Function

    <Fact>
    Public Sub Read_FoldsRunsOfSheetsIntoKeySheetsPerComponent()
        ' Sheets 1, 2 and 3 share the description "Key Sheet" and fold into one sheet numbered "1
        ' - 3". Sheet 4 ("Typical") stays on its own, so component 1 ends with two sheets and
        ' component 2 with one.
        Dim f As String = WriteIndex(
            "<FileSheetInfo><Discipline>RD</Discipline><Name>plan</Name>" &
                Sheet("1", "1", "Key Sheet") & Sheet("2", "1", "Key Sheet") & Sheet("3", "1", "Key Sheet") & Sheet("4", "1", "Typical") &
            "</FileSheetInfo><FileSheetInfo><Discipline>SP</Discipline><Name>sign</Name>" &
                Sheet("S-1", "2", "Signing") &
            "</FileSheetInfo>")

        Dim ks As KeysheetData = New KeysheetData().Read(f)

        Assert.Equal(ErrLevel.OK, ks.Error.Status)
        Assert.Null(ks.Error.Exceptions)
        Assert.Equal(2, ks.Keysheets.Length)
        Assert.Equal("Roadway Plans", ks.Keysheets(0).Component.Title)
        Assert.Equal(1, ks.Keysheets(0).Component.RefId)
        Assert.Equal(2, ks.Keysheets(0).Sheets.Length)
        Assert.Equal("1 - 3", ks.Keysheets(0).Sheets(0).Number)
        Assert.Equal("Key Sheet", ks.Keysheets(0).Sheets(0).Description)
        Assert.Equal("4", ks.Keysheets(0).Sheets(1).Number)
        Assert.Equal("Roadway Plans", ks.Keysheets(0).Sheets(1).CompTitle)
        Assert.Equal("Signing and Pavement Marking Plans", ks.Keysheets(1).Component.Title)
        Assert.Equal("S-1", ks.Keysheets(1).Sheets(0).Number)
        ' Lower-case "signing" is found among the contract set while "Structures" is not. Ref_id
        ' 9, which no component declares, gives "Unknown".
        Assert.True(ks.inContractSet("signing"))
        Assert.False(ks.inContractSet("Structures"))
        Assert.Equal("Unknown", KeysheetData.CompTitleByRefId(9))
    End Sub

    <Fact>
    Public Sub Read_OfASecondIndex_TakesTitlesFromThatIndex()
        ' The first Read fills the Shared components with "Roadway Plans". The copy in Second.xml
        ' renames that title, so the second Read must take its titles from the new file rather
        ' than from what the first one left.
        Dim body As String = "<FileSheetInfo><Discipline>RD</Discipline><Name>plan</Name>" & Sheet("1", "1", "Key Sheet") & "</FileSheetInfo>"
        Dim first As KeysheetData = New KeysheetData().Read(WriteIndex(body))
        Assert.Equal("Roadway Plans", first.Keysheets(0).Component.Title)
        Dim f As String = Path.Combine(dir, "Second.xml")
        File.WriteAllText(f, File.ReadAllText(WriteIndex(body)).Replace("Roadway Plans", "Bridge Plans"))

        Dim ks As KeysheetData = New KeysheetData().Read(f)

        Assert.Equal("Bridge Plans", ks.Keysheets(0).Component.Title)
        Assert.Equal("Bridge Plans", ks.Keysheets(0).Sheets(0).CompTitle)
    End Sub

    <Fact>
    Public Sub Read_UnreadableIndexIsCritical()
        Dim f As String = Path.Combine(dir, "bad.xml")
        ' The root is not PROJECT, so deserialization fails. KeysheetData.Read reports this as
        ' Critical, while PELTELINProjectIndex.Read lets the exception out.
        File.WriteAllText(f, "<NOTPROJECT/>")

        Dim ks As KeysheetData = New KeysheetData().Read(f)

        Assert.Equal(ErrLevel.Critical, ks.Error.Status)
        Assert.Equal("Failed to deserialize index data.", ks.Error.Exceptions(0).Message)
        Assert.ThrowsAny(Of Exception)(Function() PELTELINProjectIndex.Read(f))
    End Sub

    <Fact>
    Public Sub Read_RepeatedComponentIdIsCritical()
        Dim f As String = Path.Combine(dir, "dup.xml")
        ' The ids "1" and "01" differ as text but are the same number. The components then cannot
        ' be sorted for lookup, and the whole read is Critical.
        File.WriteAllText(f, "<PROJECT><ComponentMetadata><Components><Component ref_id=""1"" name=""A"" /><Component ref_id=""01"" name=""B"" />" &
                             "</Components></ComponentMetadata></PROJECT>")

        Dim ks As KeysheetData = New KeysheetData().Read(f)

        Assert.Equal(ErrLevel.Critical, ks.Error.Status)
        Assert.Equal("Failed to sort components for lookup.", ks.Error.Exceptions(0).Message)
    End Sub

    <Fact>
    Public Sub Read_IndexWithoutSheetsLogsAnError()
        ' An index with components but no FileSheetInfo still ends Critical, with the message
        ' about writing the sheet index.
        Dim ks As KeysheetData = New KeysheetData().Read(WriteIndex(""))

        Assert.Equal(ErrLevel.Critical, ks.Error.Status)
        Assert.Equal("Error writing project sheet index.", ks.Error.Exceptions(0).Message)
    End Sub

    <Fact>
    Public Sub Read_ASheetThatThrowsIsAWarning()
        ' The SheetOrder "X" is not a number, so only that sheet fails. The result is one Warning
        ' while sheet 2 is still read.
        Dim ks As KeysheetData = New KeysheetData().Read(WriteIndex(
            "<FileSheetInfo><Discipline>RD</Discipline><Name>plan</Name>" & Sheet("1", "X", "Key Sheet") & Sheet("2", "1", "Key Sheet") & "</FileSheetInfo>"))

        Assert.Equal(ErrLevel.Warning, ks.Error.Status)
        Assert.Equal("Error reading sheet information.", ks.Error.Exceptions.Single().Message)
    End Sub

    <Fact>
    Public Sub ProjectIdData_Read_GivesFinAndContractDate()
        Dim f As String = Path.Combine(dir, "ProjectId.xml")
        ' The Fin joins Item, Segment, PhaseGroup with PhaseType, and Sequence: 12345, 1, 5 and 2,
        ' then 1 give "12345-1-52-1". Year 2024, month 5 and day 17 give "5/17/2024".
        File.WriteAllText(f, "<PELTELINProjectID><Identification><Financial><Item>12345</Item><Segment>1</Segment>" &
                             "<PhaseGroup>5</PhaseGroup><PhaseType>2</PhaseType><Sequence>1</Sequence></Financial>" &
                             "<FederalAidNumber><FANType>A</FANType></FederalAidNumber>" &
                             "<Contract><Date><Year>2024</Year><Month>5</Month><Day>17</Day></Date><Number>T1</Number></Contract>" &
                             "</Identification></PELTELINProjectID>")

        Dim pid As ProjectIdData = New ProjectIdData().Read(f)

        Assert.Equal(ErrLevel.OK, pid.Error.Status)
        Assert.Equal("12345-1-52-1", pid.Fin)
        Assert.Equal("5/17/2024", pid.Date())
        Assert.Equal("T1", pid.Id.Identification.Contract.Number)
    End Sub

    <Fact>
    Public Sub ProjectIdData_Read_MissingFileIsCritical()
        ' A missing file gives the same Critical message as an index that cannot be deserialized.
        Dim pid As ProjectIdData = New ProjectIdData().Read(Path.Combine(dir, "none.xml"))

        Assert.Equal(ErrLevel.Critical, pid.Error.Status)
        Assert.Equal("Failed to deserialize index data.", pid.Error.Exceptions(0).Message)
    End Sub

    <Fact>
    Public Sub IsTrue_ReadsTheFirstLetter()
        ' Only the first letter counts: "yes" and "True" start with y and T, while "no" and
        ' "maybe" do not.
        Assert.True(IsTrue("yes"))
        Assert.True(IsTrue("True"))
        Assert.False(IsTrue("no"))
        Assert.False(IsTrue("maybe"))
    End Sub

End Class
