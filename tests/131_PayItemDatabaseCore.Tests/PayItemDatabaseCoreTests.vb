Imports System.IO
Imports System.Xml.Serialization
Imports PayItemDatabaseCore
Imports Xunit

Public Class PayItemDatabaseCoreTests

    ''' <summary>
    ''' The catalog has two levels of categories: Drainage holds one item with a locked adhoc, and
    ''' the nested Inlets category holds an item whose id contains two spaces.
    ''' </summary>
    Private Const Catalog As String =
"<?xml version=""1.0""?>
<PayitemDatabase>
  <Category Title=""Drainage"">
    <PayItem>
      <Attributes>
        <Id>0430175124</Id><Description>PIPE CULV, 24""</Description><Layer>DRAIN</Layer>
        <ComputeMethod>LF=length</ComputeMethod><ComputeMethodType>0</ComputeMethodType>
        <Adhocs>
          <Adhoc><Name>1</Name><Type>3</Type><Locked>1</Locked><Value>LF:60</Value></Adhoc>
        </Adhocs>
      </Attributes>
    </PayItem>
    <Category Title=""Inlets"">
      <PayItem><Attributes><Id>0425  1</Id><Description>INLETS</Description><ComputeMethodType>0</ComputeMethodType></Attributes></PayItem>
    </Category>
  </Category>
</PayitemDatabase>"

    ''' <summary>
    ''' Writes the text to a uniquely named temp .xml file and returns its path; the file is left in
    ''' place.
    ''' </summary>
    Private Shared Function TempFile(text As String) As String
        Dim fn As String = Path.Combine(Path.GetTempPath(), "pidb131_" & Guid.NewGuid.ToString("N") & ".xml")
        File.WriteAllText(fn, text)
        Return fn
    End Function

    <Fact>
    Public Sub Read_GetPayItem_SearchForPayItem()
        Dim db As PayitemCategory = PayitemCategory.Read(TempFile(Catalog))
        Assert.NotNull(db)
        Assert.Equal("Inlets", db.Categories(0).Categories(0).Title)
        ' getPayItem finds the item inside the nested category by its stored id, but the dashed
        ' form 425-1 finds nothing.
        Assert.Equal("INLETS", db.getPayItem("0425  1").Attributes.Description)
        Assert.Null(db.getPayItem("425-1"))
        Dim probe As New Payitem
        ' A leading space on the probe's id still finds the drainage item through
        ' SearchForPayItem.
        probe.Attributes.Id = " 0430175124"
        Assert.Equal("DRAIN", db.SearchForPayItem(probe).Attributes.Layer)
        probe.Attributes.Id = "9999"
        Assert.Null(db.SearchForPayItem(probe))
        ' A missing file makes Read return Nothing rather than throw.
        Assert.Null(PayitemCategory.Read(Path.Combine(Path.GetTempPath(), "no_such_pidb131.xml")))
    End Sub

    <Fact>
    Public Sub Payitem_ResultBuffer_WritesXdata()
        Dim db As PayitemCategory = PayitemCategory.Read(TempFile(Catalog))
        Dim values = db.getPayItem("0430175124").ResultBuffer().AsArray()
        Dim texts = values.Select(Function(v) CStr(v.Value)).ToList
        Assert.Equal("ZalroRa", texts(0))
        Assert.Equal(12, CInt(values(1).Value))
        Assert.Contains("ComputeMethod=LF=length", texts)
        ' The adhoc value 60 comes right after the entry "length" and carries its own type code
        ' rather than plain text's.
        Assert.Equal("60", texts(texts.IndexOf("length") + 1))
        Assert.Equal(CShort(1040), values(texts.IndexOf("length") + 1).TypeCode)
    End Sub

    <Fact>
    Public Sub AECPayItems_ReadNormalisesIds_AndWritesBack()
        Dim fn As String = TempFile(
"<PayItemReference xmlns=""urn:any"">
  <PayItem><PayItemID><ID>101-1</ID></PayItemID><PayItemDescription>MOBILIZATION</PayItemDescription>
    <UnitOfMeasure units=""LS"" /><Adhocs><Adhoc Name=""LS"" Value=""1"" /></Adhocs></PayItem>
  <PayItem><PayItemID><ID>E285 709</ID><Type>Local</Type></PayItemID></PayItem>
</PayItemReference>")
        ' Read reshapes the ids: 101-1 becomes "0101  1" with the default type SpecBook, and the
        ' key for "E285 709" is E0285709.
        Dim aec As AECPayItems = AECPayItems.Read(fn)
        Assert.Equal(2, aec.Count)
        Assert.Equal("0101  1", aec.Items(0).PayItemID.ID)
        Assert.Equal("SpecBook", aec.Items(0).PayItemID.Type)
        Assert.Equal("LS", aec.Items(0).UnitOfMeasure.units)
        Assert.Equal("E0285709", aec.Items(1).Key)
        Assert.Equal("Local", aec.Items(1).PayItemID.Type)

        Dim copy As AECPayItems.PayItem = aec.Items(0).Clone()
        copy.PayItemID.ID = "102-1"
        aec.AddItem(copy)
        Dim out As String = TempFile("")
        ' Writing to a new temp file and reading it back checks that the added copy's id is
        ' reshaped and its adhoc kept.
        aec.Write(out)
        Dim back As AECPayItems = AECPayItems.Read(out)
        Assert.Equal(3, back.Count)
        Assert.Equal("0102  1", back.Items(2).PayItemID.ID)
        Assert.Equal("1", back.Items(2).AdhocGroup.Adhocs(0).Value)
    End Sub

    <Fact>
    Public Sub GEOPayItems_NormalisesNamesAndRoundTripsWithoutDeclaration()
        Dim geo As New GEOPayItems
        ' Setting Name pads the dashed form, so 120-6 becomes "0120  6", while a four-part name
        ' like "x y z w" stays as given.
        Dim p As New GEOPayItems.PayItem With {.Name = "120-6", .Description = "EMBANKMENT"}
        p.AddAdhoc(New GEOPayItems.PayItem.AdhocClass("QF", "1.5"))
        geo.Add(p)
        geo.Add(New GEOPayItems.PayItem With {.Name = "x y z w"})
        Assert.Equal("0120  6", geo.Items(0).Name)
        Assert.Equal("x y z w", geo.Items(1).Name)

        Dim sw As New StringWriter
        Dim ser As New XmlSerializer(GetType(GEOPayItems))
        ' Serializing through XTWFND must write no XML declaration, and the output is read back
        ' through NamespaceIgnore.
        ser.Serialize(New XTWFND(sw), geo)
        Assert.DoesNotContain("<?xml", sw.ToString)
        Dim back As GEOPayItems = CType(ser.Deserialize(New NamespaceIgnore(New StringReader(sw.ToString))), GEOPayItems)
        ' The key drops the spaces from "0120  6", giving 01206, and Rounding reads back as
        ' 0.10000 though it was never set.
        Assert.Equal("01206", back.Items(0).Key)
        Assert.Equal("1.5", back.Items(0).Adhocs(0).Value)
        Assert.Equal("0.10000", back.Items(0).Rounding)
    End Sub

    <Fact>
    Public Sub Adhoc_TypeNamesAreCaseSensitive()
        ' String2Type matches case exactly: "Numeric" gives 2, while "numeric" gives 6.
        Assert.Equal("2", Adhoc.String2Type("Numeric"))
        Assert.Equal("6", Adhoc.String2Type("numeric"))
        Dim a As New Adhoc With {.sType = "Quantity"}
        Assert.Equal("5", a.Type)
        ' Setting Type to 7 makes sType read Unknown.
        a.Type = "7"
        Assert.Equal("Unknown", a.sType)
    End Sub

    <Fact>
    Public Sub UnitDefinitions_ReadTheSharedCsv()
        Dim u As New UnitDefinitions
        ' The lookup for unit "tn" returns its compute formula from the shared csv.
        Assert.Equal("TN=length*width*thickness*weight/2000", u.getComputeMethod("tn"))
        ' LF_INCR:5 is translated to the plain LF=length formula.
        Assert.Equal("LF=length", GEOPayItems.TranslateComputeMethod("LF_INCR:5"))
    End Sub

End Class
