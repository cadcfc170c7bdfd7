Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices
Imports PayItemDataBase
Imports Xunit

Public Class PayItemDataBaseTests

    ''' <summary>
    ''' The catalog nests "Base" inside "Roadway" and puts MOBILIZATION directly under "Roadway", so
    ''' one file covers both tree depth and the order of the flat list. The base item carries one
    ''' unit adhoc (type 3, value "SY:100:12") and one quantity-factor adhoc "qf" (type 2). The id
    ''' "0101  1" holds two inner spaces, so exact and trimmed lookups give different results.
    ''' </summary>
    Friend Const Catalog As String =
"<?xml version=""1.0""?>
<PayitemDatabase>
  <Category Title=""Roadway"">
    <Category Title=""Base"">
      <PayItem>
        <Attributes>
          <Id>0285709</Id><Description>OPTIONAL BASE</Description><Layer>BASE</Layer>
          <Block>BaseBlock</Block><BlockScale>1</BlockScale><BlockLibrary>Lib.dwg</BlockLibrary>
          <CategoryPath>Roadway\Base</CategoryPath><ComputeMethod>SY=length*width/9</ComputeMethod>
          <ComputeMethodType>0</ComputeMethodType>
          <Adhocs>
            <Adhoc><Name>1</Name><Type>3</Type><Locked>1</Locked><Value>SY:100:12</Value></Adhoc>
            <Adhoc><Name>qf</Name><Type>2</Type><Locked>0</Locked><Value>2.5</Value></Adhoc>
          </Adhocs>
        </Attributes>
      </PayItem>
    </Category>
    <PayItem>
      <Attributes><Id>0101  1</Id><Description>MOBILIZATION</Description><ComputeMethodType>0</ComputeMethodType></Attributes>
    </PayItem>
  </Category>
</PayitemDatabase>"

    ''' <summary>
    ''' Each call writes a fresh catalog under a GUID name ("N" gives 32 hex digits with no
    ''' hyphens), so tests never read one another's file.
    ''' </summary>
    Private Shared Function WriteCatalog() As String
        Dim fn As String = Path.Combine(Path.GetTempPath(), "pidb164_" & Guid.NewGuid.ToString("N") & ".xml")
        File.WriteAllText(fn, Catalog)
        Return fn
    End Function

    <Fact>
    Public Sub Read_BuildsTreeAndFlatList_AndFindsItems()
        Dim fn As String = WriteCatalog()
        Dim db As PayitemCategory = PayitemCategory.Read(fn)
        Assert.NotNull(db)
        ' Read keeps the path it was given unchanged in Filename.
        Assert.Equal(fn, db.Filename)
        Assert.Equal("Roadway", db.Categories(0).Title)
        Assert.Equal("Base", db.Categories(0).Categories(0).Title)
        ' Nested items are listed ahead of their parent's.
        Dim ids = PayitemCategory.PayItemsList.Select(Function(p) p.Attributes.Id).ToList
        ' PayItemsList is read through the type, not through db, so it is shared across reads;
        ' comparing the two indexes checks only their relative order, which holds whatever else
        ' the list contains.
        Assert.True(ids.IndexOf("0285709") < ids.IndexOf("0101  1"))
        Assert.Equal("MOBILIZATION", db.getPayItem("0101  1").Attributes.Description)
        ' getPayItem matches exactly; SearchForPayItem trims and ignores case.
        Assert.Null(db.getPayItem(" 0101  1 "))
        ' SearchForPayItem takes a whole Payitem rather than an id; padding on both sides makes
        ' the match depend on trimming.
        Dim probe As New Payitem
        probe.Attributes.Id = " 0285709 "
        Assert.Equal("OPTIONAL BASE", db.SearchForPayItem(probe).Attributes.Description)
    End Sub

    <Fact>
    Public Sub Read_MissingOrBadFile_GivesNothing()
        ' Both a path that does not exist and truncated XML must come back as Nothing rather than
        ' an exception.
        Assert.Null(PayitemCategory.Read(Path.Combine(Path.GetTempPath(), "no_such_pidb.xml")))
        Dim fn As String = Path.GetTempFileName()
        File.WriteAllText(fn, "<PayitemDatabase><Category")
        Assert.Null(PayitemCategory.Read(fn))
    End Sub

    <Fact>
    Public Sub Read_FileWithoutCategories_GivesTheDatabase()
        Dim fn As String = Path.GetTempFileName()
        ' A root that holds a PayItem directly, with no Category element, still reads; Categories
        ' is left as Nothing rather than an empty list.
        File.WriteAllText(fn, "<PayitemDatabase><PayItem><Attributes><Id>0101  1</Id></Attributes></PayItem></PayitemDatabase>")
        Dim db As PayitemCategory = PayitemCategory.Read(fn)
        Assert.NotNull(db)
        Assert.Null(db.Categories)
    End Sub

    <Fact>
    Public Sub ResultBuffer_WritesZalroRaXdataAndFormulaParameters()
        Dim db As PayitemCategory = PayitemCategory.Read(WriteCatalog())
        Dim pi As Payitem = db.getPayItem("0285709")
        ' The alignment name passed here comes back as the "AlignmentName=" record; AsArray keeps
        ' the buffer's order, which the index checks below rely on.
        Dim values As TypedValue() = pi.ResultBuffer("CL Main").AsArray()

        ' The leading 1001 entry names the application the following records belong to.
        Assert.Equal(New TypedValue(1001, "ZalroRa"), values(0))
        ' Eleven fixed records plus one per adhoc.
        Assert.Equal(13, CInt(values(1).Value))
        ' CStr turns every value, numeric or text, into a string, so one list serves all the
        ' checks below.
        Dim texts = values.Select(Function(v) CStr(v.Value)).ToList
        Assert.Contains("PayItem=0285709", texts)
        Assert.Contains("Layer=BASE", texts)
        Assert.Contains("AlignmentName=CL Main", texts)
        ' An adhoc is written as its Name, Type, Locked and Value joined by commas.
        Assert.Contains("adhoc=1,3,1,SY:100:12", texts)
        ' The qf adhoc sets the quantity factor before it is written.
        Assert.Contains("QuantityFactor=2.5", texts)
        ' The unit adhoc's compute method fills its variables in order.
        Dim formula As Integer = texts.IndexOf("AeccUiQTOPayItemFormulaParameters")
        ' A second 1001 entry opens another application's block after the ZalroRa records, so its
        ' index must be above 0.
        Assert.True(formula > 0)
        Assert.Equal(CShort(1001), values(formula).TypeCode)
        ' Names and values alternate after the block start: "SY:100:12" is split at the colons,
        ' and 100 and 12 are assigned in turn to length and width of "SY=length*width/9".
        Dim length As Integer = texts.IndexOf("length", formula)
        Assert.Equal("100", texts(length + 1))
        Assert.Equal("width", texts(length + 2))
        Assert.Equal("12", texts(length + 3))
        Assert.Contains("AeccUiQTOEntityPayItemData", texts)
    End Sub

    <Fact>
    Public Sub ResultBuffer_FactorAtOrBelowOneIsWrittenAsOne()
        ' A bare Payitem that is not taken from any catalog; ResultBuffer is called here without
        ' an alignment name.
        Dim pi As New Payitem
        pi.Attributes.Id = "0120  1"
        pi.Attributes.Adhocs = {New Adhoc With {.Name = "1", .Type = "3", .Locked = "1", .Value = "LF:40"},
                                New Adhoc With {.Name = "qf", .Type = "2", .Locked = "0", .Value = "0.5"}}
        Dim texts = pi.ResultBuffer().AsArray().Select(Function(v) CStr(v.Value)).ToList
        Dim qf As Integer = texts.IndexOf("QF")
        ' The factor 0.5 is at or below one, so the value after "QF" is written as "1".
        Assert.Equal("1", texts(qf + 1))
        Assert.Equal("length", texts(texts.IndexOf("length")))
        ' "LF:40" gives the method "LF=length", whose only variable takes 40.
        Assert.Equal("40", texts(texts.IndexOf("length") + 1))
    End Sub

    <Fact>
    Public Sub ResultBuffer_UnitWithFewerValuesThanVariables_KeepsTheLaterUnits()
        Dim pi As New Payitem
        pi.Attributes.Id = "0285709"
        ' "SY:100" supplies one value for two variables; the second unit "LF:40" still has to be
        ' written afterwards.
        pi.Attributes.Adhocs = {New Adhoc With {.Name = "1", .Type = "3", .Locked = "1", .Value = "SY:100"},
                                New Adhoc With {.Name = "2", .Type = "3", .Locked = "1", .Value = "LF:40"}}
        Dim texts = pi.ResultBuffer().AsArray().Select(Function(v) CStr(v.Value)).ToList
        Assert.Equal("100", texts(texts.IndexOf("length") + 1))
        ' IndexOf finds the SY block's "length" and LastIndexOf finds the LF block's, which keeps
        ' its 40.
        Assert.Equal("40", texts(texts.LastIndexOf("length") + 1))
    End Sub

    <Fact>
    Public Sub UnitDefinitions_ReadEmbeddedCsv()
        ' The constructor loads the definitions itself; the lookups below trim and ignore case ("
        ' sy ", "sy").
        Dim u As New UnitDefinitions
        Assert.True(u.Count > 0)
        Assert.True(u.isUnit(" sy "))
        Assert.False(u.isUnit("XYZ"))
        Assert.Equal("SY=length*width/9", u.getComputeMethod("sy"))
        ' An unknown unit gives an empty string, not Nothing.
        Assert.Equal("", u.getComputeMethod("XYZ"))
        ' A quoted comma stays inside its column.
        Assert.Equal("Cubic Yards, end area", u.getUnitDefinition("CYE").UnitDescription)
        Assert.Contains("width", u.Parameters)
    End Sub

    <Fact>
    Public Sub TranslateComputeMethod_PicksUnitsByKey()
        ' A unit key followed by ":" (spaces allowed) or "_" maps to that unit's method; a bare
        ' key matches without case; text that is already a formula comes back as it is; blank or
        ' Nothing gives "".
        Assert.Equal("LF=length", GEOPayItems.TranslateComputeMethod("LF:20"))
        Assert.Equal("LF=length", GEOPayItems.TranslateComputeMethod("LF : 20"))
        Assert.Equal("LF=length", GEOPayItems.TranslateComputeMethod("LF_INCR=5"))
        Assert.Equal("CY=length*width*thickness/27", GEOPayItems.TranslateComputeMethod("cy"))
        Assert.Equal("SY=a*b", GEOPayItems.TranslateComputeMethod("SY=a*b"))
        Assert.Equal("", GEOPayItems.TranslateComputeMethod("   "))
        Assert.Equal("", GEOPayItems.TranslateComputeMethod(Nothing))
    End Sub

    <Fact>
    Public Sub GroupCodes_FindByKeyWithOrWithoutLeadingZero()
        Dim gc As New GroupCodes
        ' The key "120-1" is stored without its hyphen, so the lookups below use "1201".
        Dim item As New GroupCodes.GroupItem("120-1") With {.Description = "EXCAVATION"}
        item.GroupCode.Code = "7"
        gc.Add(item)
        ' Add pads the code "7" to four digits.
        Assert.Equal("0007", item.GroupCode.Code)
        Assert.Same(item, gc.getItem("1201"))
        ' A leading zero on the lookup key still finds the item, but a space in place of the
        ' hyphen does not.
        Assert.Same(item, gc.getItem("01201"))
        Assert.Null(gc.getItem("120 1"))
        Assert.Null(New GroupCodes().getItem("1201"))
        item.GroupCode.Code = ""
        ' Setting an empty code falls back to DefaultCode.
        Assert.Equal(GroupCodes.DefaultCode, item.GroupCode.Code)
    End Sub

End Class
