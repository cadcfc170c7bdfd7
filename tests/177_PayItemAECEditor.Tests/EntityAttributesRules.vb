Imports PayItemAECEditor
Imports Xunit

''' <summary>
''' The pay-item attribute rules the EMX editor's items rest on (177's EntityAttributes).
''' </summary>
Public Class EntityAttributesRules

    <Fact>
    Public Sub Adhoc_FromText_MapsLiftAndDefaultsLocked()
        Dim a As New EntityAttributes.Adhoc("lift, 1, , 12")
        Assert.Equal("""thickness""", a.Name)
        Assert.Equal(1, a.Type)
        Assert.Equal("0", a.Locked)
        Assert.Equal("""12""", a.Value)
        ' A name that reads as a pay item is normalised and quoted.
        Assert.Equal("""0101  1""", New EntityAttributes.Adhoc("101-1,3,1,SY").Name)
        Assert.Equal("Unit", New EntityAttributes.Adhoc("x,3").sType)
    End Sub

    <Fact>
    Public Sub GetAHType_ByNameThenUnitsThenParameters()
        Assert.Equal(2, EntityAttributes.Adhoc.getAHType("""days"""))
        Assert.Equal(5, EntityAttributes.Adhoc.getAHType("LS"))
        Assert.Equal(4, EntityAttributes.Adhoc.getAHType("Remarks"))
        ' Not listed: a known unit is a quantity, a known parameter numeric, the rest unknown.
        Assert.Equal(5, EntityAttributes.Adhoc.getAHType("CYE"))
        Assert.Equal(2, EntityAttributes.Adhoc.getAHType("length"))
        Assert.Equal(6, EntityAttributes.Adhoc.getAHType("colour"))
    End Sub

    <Fact>
    Public Sub ComputeMethod_ComesFromTheUnitAdhoc_WrappedWithQF()
        Dim ea As New EntityAttributes(True)
        ea.PayItem = "285-709"
        ea.AddAdhocs(New EntityAttributes.Adhoc("285-709,3,1,SY:100:12"))
        Assert.Equal("SY", ea.Unit)
        Assert.Equal("SY=IF(SY>0,SY*QF,(length*width/9)*QF)", ea.ComputeMethod)

        Dim days As New EntityAttributes(True)
        days.PayItem = "102-1"
        days.AddAdhocs(New EntityAttributes.Adhoc("Days,2,0,30"))
        Assert.Equal("ED=IF(ED>0,ED*QF,(1*days)*QF)", days.ComputeMethod)

        ' A method that is set is kept, and its unit read from it.
        Dim lf As New EntityAttributes(True) With {.ComputeMethod = "LF=length"}
        Assert.Equal("LF", lf.Unit)
    End Sub

    <Fact>
    Public Sub BlockScale_ActiveMeansAnnotative()
        Dim ea As New EntityAttributes(True)
        ea.BlockScale = "Active Scale"
        Assert.Equal("Annotative", ea.BlockScale)
        ea.BlockScale = "  "
        Assert.Equal("", ea.BlockScale)
        ea.BlockScale = "2.0"
        Assert.Equal("2.0", ea.BlockScale)
    End Sub

    <Fact>
    Public Sub GroupItem_MergeWithNoDescriptionYet_StillMergesTheComments()
        Dim from As New GroupCodes.GroupItem("101-1")
        from.Comments.C1 = "first"
        from.Comments.C2 = "second"
        Dim item As GroupCodes.GroupItem = New GroupCodes.GroupItem("101-1").Merge(from)
        Assert.Equal({"first", "second"}, {item.Comments.C1, item.Comments.C2})
    End Sub

End Class
