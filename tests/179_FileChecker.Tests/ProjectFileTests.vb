Imports System.IO
Imports Xunit

Public Class ProjectFileTests

    <Fact>
    Public Sub Read_GivesTheSheetShapesComponentsAndReferences()
        ' GetTempFileName creates an empty temporary file, which is overwritten with a minimal
        ' project document.
        Dim f As String = Path.GetTempFileName()
        Try
            File.WriteAllText(f, "<ProjectFile NAME=""prj""><File><Info NAME=""a"" VALUE=""1"" /></File>" &
                "<KeySheetFiles version=""2""><ComponentMetadata><Components><Component ref_id=""1"" name=""Roadway Plans"" /></Components></ComponentMetadata>" &
                "<DgnMetadata ref_id=""7""><ReferenceFiles><ReferenceFile>topo.dgn</ReferenceFile><ReferenceFile>row.dgn</ReferenceFile></ReferenceFiles>" &
                "<SheetMetadata ref_id=""1""><SheetNumber>3</SheetNumber><SheetLocation>" &
                "<Plot><Shape><Point order=""1"" x=""0"" y=""0"" z=""0"" /><Point order=""2"" x=""34"" y=""22"" z=""0"" /></Shape></Plot>" &
                "<StatePlane><Shape1><Point1 order=""1"" x=""500000"" y=""600000"" z=""0"" /></Shape1></StatePlane>" &
                "</SheetLocation></SheetMetadata></DgnMetadata></KeySheetFiles></ProjectFile>")

            ' Read is called on a new instance and its returned object is asserted, so a failed
            ' parse yields Nothing and stops at NotNull.
            Dim pf As ProjectFile = New ProjectFile().Read(f)

            Assert.NotNull(pf)
            Assert.Equal("prj", pf.NAME)
            Dim ks = pf.KeySheetFiles.Single()
            Assert.Equal("Roadway Plans", ks.ComponentMetadata.Single().Components.Single().name)
            Dim dgn = ks.DgnMetadata.Single()
            Assert.Equal({"topo.dgn", "row.dgn"}, dgn.ReferenceFiles.Select(Function(r) r.Value).ToArray())
            Dim loc = dgn.SheetMetadata.Single().SheetLocation.Single()
            ' Each Plot entry is itself the point sequence, read here through the x attributes.
            Assert.Equal({"0", "34"}, loc.Plot.Single().Select(Function(p) p.x).ToArray())
            ' StatePlane nests twice, shape then point, hence two Single calls.
            Assert.Equal("600000", loc.StatePlane.Single().Single().y)
        Finally
            ' The Finally block deletes the temporary file even when an assertion throws.
            File.Delete(f)
        End Try
    End Sub

End Class
