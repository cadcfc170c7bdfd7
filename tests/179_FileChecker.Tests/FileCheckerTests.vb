Imports System.IO
Imports Xunit

' Each test runs FileChecker.exe in its own process (ProgramRun) from its own start, on a project
' made for it (TestData), and checks what the pages show.
Public Class FileCheckerTests

    ''' <summary>
    ''' Runs the program through ProgramRun with this test's project, home and answer. When
    ''' withServer is False it passes Nothing, so the server variable is removed from the child's
    ''' environment. Exit code 3 comes only after the driver prints SCRIPT DONE; a script exception
    ''' gives 4. The whole output is used as the assert message, so any SCRIPT ERROR or DIALOG line
    ''' shows on failure.
    ''' </summary>
    Private Shared Function Run(d As TestData, script As String, Optional answer As String = "", Optional withServer As Boolean = True) As ProgramRun.Result
        Dim r = ProgramRun.Run(script, d.Project, If(withServer, d.Server, Nothing), d.Home, answer)
        Assert.True(r.ExitCode = 3, r.Output)
        Return r
    End Function

    ''' <summary>
    ''' Values strips the "list=" prefix. Matching on first followed by " | " pins the first column
    ''' exactly, so "rdplan01" never picks up a longer name. Exactly one row must match; a missing
    ''' or doubled row fails with the full output.
    ''' </summary>
    Private Shared Function Row(r As ProgramRun.Result, list As String, first As String) As String
        Dim rows = r.Values(list).Where(Function(v) v.StartsWith(first & " | ")).ToArray()
        Assert.True(rows.Length = 1, list & " " & first & vbLf & r.Output)
        Return rows(0)
    End Function

    ''' <summary>
    ''' In the expected tree lines, each dash is one level below root and the colour follows in
    ''' braces. The Project list skips its first line, the root, before comparing.
    ''' </summary>
    <Fact>
    Public Sub Start_OpensTheCommandLineProjectAgainstTheTemplate()
        Using d As New TestData()
            d.MakeProject()
            Dim r = Run(d, "Opened")
            ' The driver writes every modal dialog it closes as a "DIALOG ..." line, so this
            ' asserts that starting up opened none.
            Assert.DoesNotContain("DIALOG", r.Output)
            Assert.EndsWith("- DIGITAL DELIVERY", r.Values("Text").Single())
            Assert.Equal({"root {WindowText}", "-_meta_info {WindowText}", "-roadway {WindowText}", "--eng_data {WindowText}",
                          "-drainage {WindowText}", "--eng_data {WindowText}", "-structures {WindowText}"}, r.Values("Template"))
            Dim project = r.Values("Project")
            Assert.Equal({"-_meta_info {Green} #0", "-roadway {Green} #5", "--eng_data {Green} #1", "-drainage {Green} #2", "-temp stuff {Blue} #1"},
                         project.Skip(1).ToArray())
            Assert.Equal({".\temp stuff {Red}"}, r.Values("ListViewExtraneous"))
            Assert.Equal({".\temp stuff | Space(s).  {Red}"}, r.Values("ListViewInvalidFolderNames"))
            Assert.Equal("Ready", r.Values("Status").Single())
        End Using
    End Sub

    ''' <summary>
    ''' ProgramRun puts projectFolder into the command line as given, so the added quotes keep "my
    ''' prj" one argument. The pattern allows either separator, or none, before the title suffix.
    ''' </summary>
    <Fact>
    Public Sub Start_OpensAQuotedProjectPathWithASpace()
        Using d As New TestData()
            d.MakeProject()
            Dim spaced As String = Path.Combine(d.Root, "my prj")
            Directory.Move(d.Project, spaced)
            Dim r = ProgramRun.Run("Opened", """" & spaced & """", d.Server, d.Home)
            Assert.True(r.ExitCode = 3, r.Output)
            Assert.Matches("my prj[/\\]* - DIGITAL DELIVERY$", r.Values("Text").Single())
        End Using
    End Sub

    ''' <summary>
    ''' With the server variable gone, the program falls back to its embedded template and shows a
    ''' message. The driver closes that message and the test finds it in the output.
    ''' </summary>
    <Fact>
    Public Sub Start_WithoutTheServer_UsesTheEmbeddedTemplateAndSaysSo()
        Using d As New TestData()
            d.MakeProject()
            Dim r = Run(d, "Opened", withServer:=False)
            Assert.Contains("DIALOG FileChecker | OK | Default PROJECT_TEMPLATE loaded from application embedded resourse.", r.Output)
            Assert.Contains("-structures {WindowText}", r.Values("Template"))
            Assert.Contains("-signals {WindowText}", r.Values("Template"))
        End Using
    End Sub

    ''' <summary>
    ''' The answer ticks RadioButtonClassic in the Project Type dialog. Because something was
    ''' answered, the driver closes the dialog with OK, not Cancel. Against the classic template,
    ''' drainage\eng_data and structures are reported missing.
    ''' </summary>
    <Fact>
    Public Sub OpenClassic_ListsMissingFolders()
        Using d As New TestData()
            d.MakeProject()
            Dim r = Run(d, "OpenClassic", "RadioButtonClassic")
            Assert.Contains("DIALOG Project Type |", r.Output)
            Assert.EndsWith("- CLASSIC (EDI) DELIVERY", r.Values("Text").Single())
            Assert.Equal({".\drainage\eng_data {Red}", ".\structures {Red}"}, r.Values("ListViewMissing"))
            Assert.Contains("-structures {Red}", r.Values("Template"))
        End Using
    End Sub

    ''' <summary>
    ''' Each Row call asserts a single matching line and then checks its trailing columns and
    ''' colour. The count of 8 project files is the same total the Distribution test reads.
    ''' </summary>
    <Fact>
    Public Sub TestAll_ProcessesEveryPage()
        Using d As New TestData()
            d.MakeProject()
            Dim r = Run(d, "TestAll")
            Assert.DoesNotContain("DIALOG", r.Output)
            ' Project Files: the empty file, the two notes.txt.
            Assert.EndsWith("Zero length file. {Red}", Row(r, "ListViewProjectFiles", "empty"))
            Assert.Equal(8, r.Values("ListViewProjectFilesAll").Length)
            ' Two rows start with "notes | txt", one for each notes.txt in a different folder.
            Assert.Equal(2, r.Values("ListViewDuplicateFileNames").Where(Function(v) v.StartsWith("notes | txt")).Count())
            ' MicroStation Files: against the compliance rules.
            Assert.EndsWith("| OK | rdplan {Green}", Row(r, "ListViewMSFileNamesAll", "rdplan01"))
            Assert.EndsWith("| Name belongs to discipline drainage. | drxs {Goldenrod}", Row(r, "ListViewMSFileNames", "drxs01"))
            Assert.EndsWith("| Non-standard file name. |  {Red}", Row(r, "ListViewMSFileNames", "xyz1"))
            Assert.EndsWith("| Critical | rdplan | Roadway plan sheets {Green}", Row(r, "ListViewCriticalFileReport", "rdplan01"))
            ' Quality Control Reports.
            Assert.Equal({"qcreport.txt"}, r.Values("QCReportFile"))
            ' The whole row is compared, so the column order is fixed: name, extension,
            ' lower-cased folder, then the report fields, ending with the result and its colour.
            Assert.Equal("rdplan01 | dgn | c:\projects\prj1\roadway | Yes | 97% |  | 3/7/2024 9:05:02 PM | tester | roadway.rules | Passed {Green}",
                         Row(r, "ListViewQCReport", "rdplan01"))
            Assert.EndsWith("| 60% |  | 3/7/2024 9:05:02 PM | tester | roadway.rules | Failed {Red}", Row(r, "ListViewQCReport", "xyz1"))
            Assert.Equal("Ready", r.Values("Status").Single())
        End Using
    End Sub

    ''' <summary>
    ''' The command line names a folder that does not exist, and projects sets where File &gt; Open
    ''' starts. The "OK" answer presses OK in the Browse For Folder dialog, so the title and lists
    ''' come from the chosen prj1.
    ''' </summary>
    <Fact>
    Public Sub OpenAndTestAll_OpensTheChosenFolder()
        Using d As New TestData()
            d.MakeProject()
            Dim r = ProgramRun.Run("OpenAndTestAll", Path.Combine(d.Root, "none"), d.Server, d.Home, "OK", projects:=d.Project)
            Assert.True(r.ExitCode = 3, r.Output)
            Assert.Contains("DIALOG Browse For Folder", r.Output)
            Assert.Matches("^FileChecker .*prj1[/\\]* - DIGITAL DELIVERY$", r.Values("Text").Single())
            Assert.Equal(2, r.Values("ListViewMSFileNames").Length)
        End Using
    End Sub

    ''' <summary>
    ''' The script prints a "Reloaded=" marker between its two dumps, and IndexOf splits the lines
    ''' there. If the marker were missing, at would be -1 and Take(-1) would be empty, so the first
    ''' assert fails. After the marker only the single "Nothing to report." line may remain.
    ''' </summary>
    <Fact>
    Public Sub ReloadData_ProcessesThePageAgain()
        Using d As New TestData()
            d.MakeProject()
            Dim r = Run(d, "Reload")
            Dim lines = r.Lines
            Dim at = Array.IndexOf(lines, "Reloaded=")
            Assert.Contains(lines.Take(at), Function(l) l.StartsWith("ListViewProjectFiles=empty | txt") AndAlso l.EndsWith("Zero length file. {Red}"))
            Assert.Equal({"ListViewProjectFiles=Nothing to report. {Green}"}, lines.Skip(at + 1).Where(Function(l) l.StartsWith("ListViewProjectFiles=")).ToArray())
        End Using
    End Sub

    ''' <summary>
    ''' The 8-file total gives roadway 5/8 = 62.5, shown as 62, and drainage 2/8 = 25. Bars read
    ''' count over the largest folder's count, 5, hence "5/5" and "2/5".
    ''' </summary>
    <Fact>
    Public Sub Distribution_ShowsFilesPerFolder()
        Using d As New TestData()
            d.MakeProject()
            Dim r = Run(d, "Distribution")
            Dim labels = r.Values("Label")
            ' Each folder row: name, percent of the 8 files, count; the bars scale to the largest.
            Assert.Equal({".\roadway", "62", "5"}, labels.SkipWhile(Function(l) l <> ".\roadway").Take(3).ToArray())
            Assert.Equal({".\drainage", "25", "2"}, labels.SkipWhile(Function(l) l <> ".\drainage").Take(3).ToArray())
            Assert.Equal("8", labels(Array.IndexOf(labels, "Total Files") + 1))
            Assert.Contains("5/5", r.Values("Bar"))
            Assert.Contains("2/5", r.Values("Bar"))
        End Using
    End Sub

    ''' <summary>
    ''' After the search finds rdplan01.dgn alone, the reset must restore the "[All Names]" filter
    ''' and a zero result count.
    ''' </summary>
    <Fact>
    Public Sub Search_FindsByRegularExpression_AndResetClears()
        Using d As New TestData()
            d.MakeProject()
            Dim r = Run(d, "Search")
            Dim found = r.Values("ListViewSearchResults")
            Assert.Single(found)
            Assert.StartsWith(" | rdplan01 | dgn |", found(0))
            Assert.Equal("[All Names]", r.Values("NameFilter").Single())
            Assert.Equal("0", r.Values("Results").Single())
        End Using
    End Sub

    ''' <summary>
    ''' The "No" answer presses No on the prompt about searching all file types. Only notes.txt in
    ''' drainage is found, with its path lower-cased as the list shows it. AllTypes stays 0.
    ''' </summary>
    <Fact>
    Public Sub Search_FindsTextInTheChosenTypes_AndAsksBeforeSearchingAllTypes()
        Using d As New TestData()
            d.MakeProject()
            Dim r = Run(d, "SearchText", "No")
            Dim found = r.Values("ListViewSearchResults")
            Assert.Single(found)
            Assert.StartsWith(" | notes | txt | " & Path.Combine(d.Project, "drainage").ToLower(), found(0))
            Assert.Contains("Continue searching for ""other"" in all file types anyway?", r.Output)
            Assert.Equal("0", r.Values("AllTypes").Single())
        End Using
    End Sub

    ''' <summary>
    ''' rdplan02.d shares the searched text but not the extension, so it must stay out and leave
    ''' rdplan01.dgn the only hit.
    ''' </summary>
    <Fact>
    Public Sub Search_NamesContainingATextAmongTheChosenTypes()
        Using d As New TestData()
            d.MakeProject()
            d.WriteFile("roadway/rdplan02.d", "not a design file")
            Dim r = Run(d, "SearchContains")
            Dim found = r.Values("ListViewSearchResults")
            Assert.Single(found)
            Assert.StartsWith(" | rdplan01 | dgn |", found(0))
        End Using
    End Sub

    ''' <summary>
    ''' The 6000-character PLANS file passes. The empty SPECS file placed in roadway gets both of
    ''' its faults joined by "; ". Rows are keyed by the lower-cased file name.
    ''' </summary>
    <Fact>
    Public Sub RequiredFiles_GoodPlansShowGreen_AndASizeWarningStays()
        Using d As New TestData()
            d.MakeProject()
            d.WriteFile("prj1-PLANS.pdf", New String("x"c, 6000))
            d.WriteFile("roadway/prj1-SPECS.pdf", "")
            Dim r = Run(d, "RequiredFiles")
            Assert.EndsWith("| OK {Green}", Row(r, "ListViewRequiredEDFiles", "prj1-plans"))
            Assert.EndsWith("| Zero length file; Not in Specs folder. {Red}", Row(r, "ListViewRequiredEDFiles", "prj1-specs"))
        End Using
    End Sub

    ''' <summary>
    ''' The "Open" answer presses the button of that name in the Create Report File dialog. The
    ''' report is then read from FileChecker.htm in the project folder.
    ''' </summary>
    <Fact>
    Public Sub Report_WritesTheCheckedSectionsAsHtml()
        Using d As New TestData()
            d.MakeProject()
            Dim r = Run(d, "Report", "Open")
            Assert.Contains("DIALOG Create Report File |", r.Output)
            Dim html = File.ReadAllText(Path.Combine(d.Project, "FileChecker.htm"))
            Assert.Contains("<html>", html)
            Assert.Contains("Non-Standard Folder Names", html)
            Assert.Contains("temp stuff", html)
            Assert.Contains("Zero length file.", html)
            Assert.Contains("Quality Control Reports", html)
            Assert.Contains("roadway.rules", html)
        End Using
    End Sub

    ''' <summary>
    ''' A comment key joins the list name, file name, extension and folder with "+", then turns
    ''' every space into "_". The asserts check that angle brackets in both the row text and the
    ''' comment reach the HTML only as entities.
    ''' </summary>
    <Fact>
    Public Sub Report_WritesRowTextAndCommentsAsText()
        Using d As New TestData()
            d.MakeProject()
            d.WriteFile("temp stuff/<draft>.txt", "draft")
            Dim key = ("ListViewProjectFiles+<draft>+txt+" & Path.Combine(d.Project, "temp stuff")).Replace(" ", "_")
            d.WriteFile("FileChecker.cmt", key & " = rename to <final>" & vbCrLf)
            Run(d, "Report", "Open")
            Dim html = File.ReadAllText(Path.Combine(d.Project, "FileChecker.htm"))
            Assert.Contains("&lt;draft&gt;", html)
            Assert.Contains("Comment: rename to &lt;final&gt;", html)
            Assert.DoesNotContain("<draft>", html)
            Assert.DoesNotContain("<final>", html)
        End Using
    End Sub

    ''' <summary>
    ''' The answer fills TextBoxComment, then presses OK, then Save, in whichever dialogs hold those
    ''' controls. The comment lands in the row's Tag and in FileChecker.cmt as "key = text".
    ''' </summary>
    <Fact>
    Public Sub Comment_IsKeptOnTheRowAndSavedWithTheProject()
        Using d As New TestData()
            d.MakeProject()
            Dim r = Run(d, "Comment", "TextBoxComment=check this name;OK;Save")
            Assert.Equal("check this name", r.Values("Tag").Single())
            Dim cmt = File.ReadAllText(Path.Combine(d.Project, "FileChecker.cmt"))
            Assert.Contains("ListViewMSFileNames+drxs01+dgn+", cmt)
            Assert.Contains(" = check this name", cmt)
        End Using
    End Sub

    ''' <summary>
    ''' Unlike the report test, this key uses the lower-cased roadway path, matching how rows show
    ''' folders. A row with no comment still prints, with an empty text after " | ".
    ''' </summary>
    <Fact>
    Public Sub CommentsOpen_AppliesTheFileToTheRows()
        Using d As New TestData()
            d.MakeProject()
            Dim key = ("ListViewMSFileNames+xyz1+dgn+" & Path.Combine(d.Project, "roadway").ToLower()).Replace(" ", "_")
            d.WriteFile("FileChecker.cmt", key & " = renamed next week" & vbCrLf)
            Dim r = Run(d, "CommentsOpen", "Open;OK")
            Assert.Contains("DIALOG Applying Comment Data |", r.Output)
            Assert.Contains("xyz1 | renamed next week", r.Values("Comment"))
            Assert.Contains("drxs01 | ", r.Values("Comment"))
        End Using
    End Sub

    ''' <summary>
    ''' Only the first " = " separates key from text, so the later "= abc" survives in the comment.
    ''' </summary>
    <Fact>
    Public Sub CommentsOpen_KeepsTheTextAfterAnEqualsSign()
        Using d As New TestData()
            d.MakeProject()
            Dim key = ("ListViewMSFileNames+xyz1+dgn+" & Path.Combine(d.Project, "roadway").ToLower()).Replace(" ", "_")
            d.WriteFile("FileChecker.cmt", key & " = rename to xyz = abc" & vbCrLf)
            Dim r = Run(d, "CommentsOpen", "Open;OK")
            Assert.Contains("xyz1 | rename to xyz = abc", r.Values("Comment"))
        End Using
    End Sub

    ''' <summary>
    ''' ChrW(233) is an accented e. A folder name containing it goes to the invalid-names list as a
    ''' special character, not as a space.
    ''' </summary>
    <Fact>
    Public Sub Start_AnAccentedLetterInAFolderNameIsASpecialCharacter()
        Using d As New TestData()
            d.MakeProject()
            d.WriteFile("caf" & ChrW(233) & "/keep.txt", "keep")
            Dim r = Run(d, "Opened")
            Assert.Contains(".\caf" & ChrW(233) & " | Special character(s).  {Red}", r.Values("ListViewInvalidFolderNames"))
        End Using
    End Sub

    ''' <summary>
    ''' MakeDelivery adds the delivery files these lists check. Rows are found by file name in both
    ''' the full lists and the problem-only lists.
    ''' </summary>
    <Fact>
    Public Sub Pedds_ChecksManifestSignaturesAndHashes()
        Using d As New TestData()
            d.MakeProject()
            d.MakeDelivery()
            Dim r = Run(d, "PeddsClassic", "RadioButtonClassic")
            Assert.EndsWith("| OK {Green}", Row(r, "ListViewPeddsAll", "rdplan01"))
            Assert.EndsWith("| Disk file SHA mismatch. {Red}", Row(r, "ListViewPedds", "xyz1"))
            Assert.EndsWith("| Not Found on Disk. {Red}", Row(r, "ListViewPedds", "gone"))
            Assert.EndsWith("| OK {Green}", Row(r, "ListViewSignatureFilesAll", "pe1234"))
            Assert.EndsWith("| OK {Green}", Row(r, "ListViewSignatureFilesAll", "rdplan01"))
            Assert.EndsWith("| SHA mismatch in Manifest. {Red}", Row(r, "ListViewDiskFiles", "xyz1"))
            Assert.EndsWith("| Not in Manifest. {Red}", Row(r, "ListViewDiskFiles", "drxs01"))
            Assert.Equal(2, r.Values("ListViewNotSignedSealed").Length)
            Assert.EndsWith("Not found in signatories {Goldenrod}", Row(r, "ListViewNotSignedSealed", "xyz1"))
        End Using
    End Sub

    ''' <summary>
    ''' Stripping the SHA-1 element from the xyz1 entry checks that processing continues to the
    ''' later "gone" entry, both in the manifest list and in the not-signed list.
    ''' </summary>
    <Fact>
    Public Sub Pedds_GoesOnPastAManifestEntryWithoutSha()
        Using d As New TestData()
            d.MakeProject()
            d.MakeDelivery()
            Dim manifest = Path.Combine(d.Project, "_meta_info", "manifest.xml")
            File.WriteAllText(manifest, File.ReadAllText(manifest).Replace("xyz1.dgn</URL><SHA-1>00000000-00000000-00000000-00000000-00000000</SHA-1>", "xyz1.dgn</URL>"))
            Dim r = Run(d, "PeddsClassic", "RadioButtonClassic")
            Assert.EndsWith("| Not Found on Disk. {Red}", Row(r, "ListViewPedds", "gone"))
            Assert.Contains("| dgn | " & Path.Combine(d.Project, "roadway") & " | ", Row(r, "ListViewNotSignedSealed", "gone"))
        End Using
    End Sub

    ''' <summary>
    ''' One Index.xml feeds both the sheet list and the design-attribute rows. The sheet absent from
    ''' disk and index collects its faults joined by "; " and turns red.
    ''' </summary>
    <Fact>
    Public Sub SheetInfoAndDesignAttributes_FromTheIndex()
        Using d As New TestData()
            d.MakeProject()
            d.MakeSheetIndex()
            Dim r = Run(d, "SheetInfoClassic", "RadioButtonClassic")
            Dim delivered = Row(r, "ListViewSheetInfo", "000100070rdplan01.PS")
            Assert.Contains("| Roadway Plans |  | 7 | Plan sheet |", delivered)
            Assert.EndsWith("| OK | 010000000000070000 {Green}", delivered)
            Assert.Contains("| File not found on disk; Not found in Index.xml;", Row(r, "ListViewSheetInfo", "000100080rdprof01.PS"))
            Assert.EndsWith("{Red}", Row(r, "ListViewSheetInfo", "000100080rdprof01.PS"))
            Assert.Single(r.Values("ListViewSheetInfoAll"))
            Assert.EndsWith("| OK | 010000000000070000 {Green}", Row(r, "ListViewSheetInfoAll", "000100070rdplan01.PS"))
            ' Design Attributes (MicroStation page) from the same Index.xml.
            Assert.EndsWith("| 7 | Default | rdtopo01.dgn | OK {Green}", Row(r, "ListViewAttributeDataAll", "rdplan01"))
            Assert.EndsWith("|  |  |  | File not found on disk. {Red}", Row(r, "ListViewAttributeData", "rdxs01"))
        End Using
    End Sub

    ''' <summary>
    ''' A sheet the index can't be read for is reported in goldenrod in its own row, with no error
    ''' dialog. Both sheets 7 and 8 of the rdplan01 entry still match.
    ''' </summary>
    <Fact>
    Public Sub SheetInfo_MatchesEachSheetOfAnEntry_AndGoesOnPastAnUnreadableIndexSheet()
        Using d As New TestData()
            d.MakeProject()
            d.MakeTwoSheetIndex()
            Dim r = Run(d, "SheetInfoClassic", "RadioButtonClassic")
            Assert.DoesNotContain("DIALOG Error", r.Output)
            Assert.Contains("| Roadway Plans |  | 7 | Sheet 7 |", Row(r, "ListViewSheetInfo", "000100070rdplan01.PS"))
            Assert.Contains("| Roadway Plans |  | 8 | Sheet 8 |", Row(r, "ListViewSheetInfo", "000100080rdplan01.PS"))
            Assert.EndsWith("| Error reading Index.xml. | 010000000000090000 {Goldenrod}", Row(r, "ListViewSheetInfo", "000100090rdprof01.PS"))
        End Using
    End Sub

    ''' <summary>
    ''' The About and User Feedback dialogs are captured as DIALOG lines. The ReadMe title appears
    ''' among the opened windows, and the main form ends closed.
    ''' </summary>
    <Fact>
    Public Sub HelpAndExit()
        Using d As New TestData()
            d.MakeProject()
            Dim r = Run(d, "HelpAndExit")
            Assert.Contains("DIALOG About FileChecker |", r.Output)
            Assert.Contains("DIALOG User Feedback for FileChecker |", r.Output)
            Assert.Contains("ReadMe Notes", r.Values("Open"))
            Assert.Equal("True", r.Values("Closed").Single())
        End Using
    End Sub

End Class
