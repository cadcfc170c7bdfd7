Imports System.IO
Imports System.Xml.Serialization
Imports LandXMLNamespace
Imports Xunit
Imports Modules = LandXMLConvertModules.LandXMLConvertModules

''' <summary>
''' The four conversions of 185 on the shared lxml document, read from site.xml as the converter
''' form reads its input (NamespaceIgnore). No form is handed in, so every output is chosen.
''' </summary>
Public Class ConvertModulesTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own folder under the temp path, named with a fresh GUID in "N" form, so
    ''' the log and output files of one test never meet those of another.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "lxc185_" & Guid.NewGuid().ToString("N"))

    ''' <summary>
    ''' xUnit builds a new instance for every test, so this constructor runs before each one and
    ''' reloads site.xml into Modules.lxml, undoing the empty document that
    ''' Convert_NoPointsOrChainsLeavesNoEmptyFiles puts there.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(dir)
        Using r As New StreamReader(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "site.xml"))
            ' The parsed document goes into Modules.lxml, a shared field. The conversions below
            ' read it from there; none of them takes it as an argument.
            Modules.lxml = CType(New XmlSerializer(GetType(LandXML)).Deserialize(New NamespaceIgnore(r)), LandXML)
        End Using
    End Sub

    ''' <summary>
    ''' Runs after each test. The recursive delete removes log.txt and every output file written
    ''' into the folder.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(dir, True)
    End Sub

    ''' <summary>
    ''' Gives the job a writer on log.txt, closes that writer, then reads the log back into the
    ''' ByRef argument. The job's Boolean comes back unchanged, so a test can check both the result
    ''' and the logged messages.
    ''' </summary>
    Private Function Run(job As Func(Of StreamWriter, Boolean), ByRef log As String) As Boolean
        Dim result As Boolean
        Dim logfile As String = Path.Combine(dir, "log.txt")
        ' The Using block has to end before ReadAllText. Until the writer is disposed, buffered
        ' log text may not be on disk and the file is still open for writing.
        Using w As New StreamWriter(logfile)
            result = job(w)
        End Using
        log = File.ReadAllText(logfile)
        Return result
    End Function

    <Fact>
    Public Sub Convert2CAiCE_WritesSrvAndKcp()
        Dim srv As String = Path.Combine(dir, "site.srv"), kcp As String = Path.Combine(dir, "site.kcp")
        Dim log As String = Nothing
        ' The fourth argument "-99.0" becomes the elevation of points that have only two values,
        ' as the CL11 line shows. The Boolean result is kept so it can be checked once the files
        ' are read.
        Dim errors As Boolean = Run(Function(w) Modules.Convert2CAiCE(srv, kcp, w, "-99.0", Nothing, False), log)

        Dim srvLines As String() = File.ReadAllLines(srv)
        ' Three values: easting, northing, elevation. Two values: the default z stands in.
        Assert.Contains("L B 1 2000.00 5000.00 101.50 CL CL10 CTR" & vbTab & "found", srvLines)
        ' The expected line has two spaces before the northing, so the assertion matches that
        ' exact spacing.
        Assert.Contains("L B 1 2000.00  5010.00 -99.0 CL CL11 CTR", srvLines)
        ' 12.5000 is the same number that appears as "ST:" in the .kcp. It is printed with four
        ' decimals, where coordinates get two.
        Assert.Contains("BEGIN CENTER B 1 12.5000 CL CTR", srvLines)
        Dim kcpText As String = File.ReadAllText(kcp)
        ' Because the fields are joined with Environment.NewLine into one string, they must sit on
        ' consecutive lines in exactly this order.
        Assert.Contains("PN: CL10" & Environment.NewLine & "XC: 2000.00" & Environment.NewLine & "YC: 5000.00" & Environment.NewLine & "ZC: 101.50", kcpText)
        ' The description's text after a tab is the point's comment.
        Assert.Contains("CM: found" & Environment.NewLine & "PD: CTR", kcpText)
        ' The chain's consecutive points are condensed to one range; its description gathers the
        ' plan feature's and the chain's.
        Assert.Contains("*** SURVEY CHAIN ***" & Environment.NewLine & "CN: CENTER" & Environment.NewLine & "ST: 12.5000", kcpText)
        ' Worked example: CL10, CL11 and CL12 become "CL10-12". The shared prefix is written once,
        ' and the last point gives only its number.
        Assert.Contains("CP: CL10-12", kcpText)
        Assert.Contains("DS: Centerline - CTR", kcpText)
        ' EndsWith requires the end marker to be the last line and to carry its own line break.
        Assert.EndsWith("*** END ***" & Environment.NewLine, kcpText)
        ' A point without geometry, a single value and an undefined chain point are logged.
        Assert.Contains("Geometry value missing for Point STN1", log)
        Assert.Contains("Point BAD1 contains a SINGLE value", log)
        Assert.Contains("Point EP9 in chain is not defined", log)
        ' The conversion reports True here because errors were logged, even though both output
        ' files were still written.
        Assert.True(errors)
    End Sub

    <Fact>
    Public Sub Convert2GEOPAK_WritesPointsAndChains()
        Dim inp As String = Path.Combine(dir, "site.inp")
        Dim log As String = Nothing
        Run(Function(w) Modules.Convert2GEOPAK(inp, w, Nothing, False), log)

        Dim lines As String() = File.ReadAllLines(inp)
        ' GEOPAK lines give the northing before the easting, the opposite order to the .srv. CL11,
        ' which has two values, gets no EL part at all rather than a default elevation.
        Assert.Contains("STORE CL10 N 5000.00 E 2000.00 EL 101.50", lines)
        Assert.Contains("STORE CL11 N 5010.00 E 2000.00", lines)
        ' Unlike the .kcp range, the chain here lists every point by its full name.
        Assert.Contains("STORE CHAIN CENTER CL10 CL11 CL12", lines)
        ' EDGE keeps one defined point only, so it is no chain.
        Assert.DoesNotContain(lines, Function(l) l.StartsWith("STORE CHAIN EDGE"))
        ' BAD1, the point with a single value, gets no STORE line.
        Assert.DoesNotContain(lines, Function(l) l.StartsWith("STORE BAD1"))
        Assert.Contains("Chain EDGE has a single point", log)
    End Sub

    <Fact>
    Public Sub Convert_NoPointsOrChainsLeavesNoEmptyFiles()
        ' The shared document is replaced by an empty one for this test only. The next test's
        ' constructor loads site.xml again.
        Modules.lxml = New LandXML()
        Dim srv As String = Path.Combine(dir, "e.srv"), kcp As String = Path.Combine(dir, "e.kcp"), inp As String = Path.Combine(dir, "e.inp")
        Dim log As String = Nothing
        ' Or, not OrElse, so both conversions run even if the first returns True. With OrElse,
        ' GEOPAK would be skipped and its file check would prove nothing.
        Run(Function(w) Modules.Convert2CAiCE(srv, kcp, w, "", Nothing, False) Or Modules.Convert2GEOPAK(inp, w, Nothing, False), log)
        Assert.False(File.Exists(srv))
        Assert.False(File.Exists(kcp))
        Assert.False(File.Exists(inp))
        Assert.Contains("No Plan Features found", log)
    End Sub

    <Fact>
    Public Sub XMLGroupBy_GroupsByFeatureCodeAndRemovesSurveyMetadata()
        Dim log As String = Nothing
        Dim grouped As LandXML = Nothing
        Run(Function(w)
                ' The third argument is True here and False in the theory. With True, Survey comes
                ' back Nothing and STN1 is gone; with False, Survey stays and all six points
                ' remain.
                grouped = Modules.XMLGroupBy(GroupBy.FEATURECODE, w, True)
                ' The lambda returns False only to fit Run's Func(Of StreamWriter, Boolean). The
                ' grouped document leaves the lambda through the captured variable.
                Return False
            End Function, log)

        Assert.Equal(New String() {"CL", "EP"}, grouped.CgPoints.Select(Function(g) g.name).ToArray())
        Assert.Equal(New String() {"CL10", "CL11", "CL12"}, grouped.CgPoints(0).Items.Cast(Of CgPoint).Select(Function(p) p.name).ToArray())
        ' STN1 has no pointGeometry: a program generated point, removed with the survey.
        Assert.DoesNotContain(grouped.CgPoints.SelectMany(Function(g) g.Items.Cast(Of CgPoint)), Function(p) p.name = "STN1")
        ' The grouped result is a new document: its Survey is Nothing while the shared lxml keeps
        ' its own. PlanFeatures, by contrast, is the same object reference, not a copy.
        Assert.Null(grouped.Survey)
        Assert.Same(Modules.lxml.PlanFeatures, grouped.PlanFeatures)
        Assert.NotNull(Modules.lxml.Survey)
        Assert.Contains("program generated points removed", log)
    End Sub

    ''' <summary>
    ''' The joined names list groups in order. In ",CTR,EOP" the first group name is the empty
    ''' string.
    ''' </summary>
    <Theory>
    <InlineData(GroupBy.UNGROUPED, "Field")>
    <InlineData(GroupBy.POINTGROUP, "Field")>
    <InlineData(GroupBy.DESCCODE, ",CTR,EOP")>
    <InlineData(GroupBy.FEATUREPOINTGROUP, "Field,Field - CL,Field - EP")>
    Public Sub XMLGroupBy_KeepsEveryPointUnderEachKey(gb As GroupBy, names As String)
        Dim grouped As LandXML = Nothing
        Run(Function(w)
                grouped = Modules.XMLGroupBy(gb, w, False)
                Return False
            End Function, Nothing)
        Assert.Equal(names, String.Join(",", grouped.CgPoints.Select(Function(g) g.name)))
        ' In every grouping the items add up to the six points that VerifyLandXML counts.
        Assert.Equal(6, grouped.CgPoints.Sum(Function(g) g.Items.Length))
        Assert.NotNull(grouped.Survey)
    End Sub

    <Fact>
    Public Sub VerifyLandXML_LogsUndefinedChainPointsAndCounts()
        Dim log As String = Nothing
        Run(Function(w)
                Modules.VerifyLandXML(w)
                Return False
            End Function, log)
        Assert.Contains("Point EP9 in chain is not defined. Chain EDGE", log)
        Assert.Contains("Point BAD1 contains a SINGLE value", log)
        ' The summary line is matched word for word, including "1 errors".
        Assert.Contains("6 points, 2 chains, 1 errors, 1 warnings.", log)
    End Sub

    <Fact>
    Public Sub ReadAndWrite_KeepUnknownElementsAndLeaveOutTheDeclaration()
        Dim sb As New Text.StringBuilder
        Using sw As New StringWriter(sb)
            Dim ser As New XmlSerializer(GetType(LandXML))
            ' Writing through XTWFND rather than a plain writer is what leaves out the XML
            ' declaration, as the first assertion checks. The others show that elements and
            ' attributes read from site.xml are written back out.
            ser.Serialize(New XTWFND(sw), Modules.lxml)
        End Using
        Dim text As String = sb.ToString()
        Assert.DoesNotContain("<?xml", text)
        Assert.Contains("<Imperial areaUnit=""squareFoot""", text)
        Assert.Contains("<SurveyHeader name=""Job1"" purpose=""topo""", text)
        Assert.Contains("version=""1.2""", text)
    End Sub

End Class
