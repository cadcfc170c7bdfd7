Imports Acad
Imports Autodesk.AutoCAD.DatabaseServices
Imports EntityManagerCore
Imports Xunit

''' <summary>The commands that put pay items on entities and take them off (xdata of application ZalroRa and the two
''' quantity take-off applications), typed into acad's dispatch on the test's drawing.</summary>
Public Class XDataTests
    Inherits EntityManagerSession

    ''' <summary>
    ''' Returns the pay item codes on an entity: code 1000 strings starting "PayItem=", with that
    ''' 8-character prefix cut off, e.g. "PayItem=0120  1" gives "0120  1"; null XData gives an
    ''' empty array.
    ''' </summary>
    Private Shared Function PayItems(e As Entity) As String()
        If e.XData Is Nothing Then Return New String() {}
        Return e.XData.AsArray().Where(Function(v) v.TypeCode = 1000 AndAlso CStr(v.Value).StartsWith("PayItem=")).Select(Function(v) CStr(v.Value).Substring(8)).ToArray()
    End Function

    ''' <summary>
    ''' Lists the application names (code 1001) in xdata order, one per application section; empty
    ''' when XData is null.
    ''' </summary>
    Private Shared Function Apps(e As Entity) As String()
        If e.XData Is Nothing Then Return New String() {}
        Return e.XData.AsArray().Where(Function(v) v.TypeCode = 1001).Select(Function(v) CStr(v.Value)).ToArray()
    End Function

    <Fact>
    Public Sub AppendsPayitems_PutsTheSelectedPayItemOnTheChosenEntities()
        Dim h = EntityHandles()
        Using d = Driver()
            Run("EMX")
            PickPayItem("0110  1  1")
            ' h(0) is picked, the empty answer ends the selection and SAVE writes the file.
            Type("PELTELIN_EMX_AppendsPayitems", h(0), "", "SAVE")
            Assert.Null(Session.LastError)
        End Using
        Dim e = Entities(Drawing)
        Assert.Equal({"0110  1  1"}, PayItems(e(0)))
        ' One pay item writes three application sections, in this order.
        Assert.Equal({"ZalroRa", "AeccUiQTOPayItemFormulaParameters", "AeccUiQTOEntityPayItemData"}, Apps(e(0)))
        ' The pay item's description is stored next to its code.
        Assert.Contains(e(0).XData.AsArray(), Function(v) CStr(v.Value) = "Description=CLEARING AND GRUBBING")
        ' The first pay item puts the entity on its layer, copied from the layer template.
        Assert.Equal("PAY_ClearingGrubbing", e(0).Layer)
        ' The entity not picked is left without pay items.
        Assert.Empty(PayItems(e(1)))
    End Sub

    <Fact>
    Public Sub AppendsPayitems_WithNoPayItemSelected_ChangesNothing()
        Dim h = EntityHandles()
        Dim text As String
        Using d = Driver()
            Run("EMX")
            ' With no pay item selected the command only reports it; nothing is picked.
            moduleMain.SelectedPayitem = Nothing
            text = Type("PELTELIN_EMX_AppendsPayitems", "SAVE")
        End Using
        Assert.Contains("No pay item selected to assign.", text)
        ' No entity of the drawing has xdata afterwards.
        Assert.All(Entities(Drawing), Sub(x) Assert.Null(x.XData))
    End Sub

    <Fact>
    Public Sub AppendKeepsEarlierPayItems_ReplaceTakesTheirPlace()
        Dim h = EntityHandles()
        Using d = Driver()
            Run("EMX")
            PickPayItem("0110  1  1")
            Type("PELTELIN_EMX_AppendsPayitems", h(0), "")
            PickPayItem("0120  1")
            Type("PELTELIN_EMX_AppendsPayitems", h(0), "", "SAVE")
            ' Sorted because the stored order is not part of the check.
            Assert.Equal({"0110  1  1", "0120  1"}, PayItems(Entities(Drawing)(0)).OrderBy(Function(x) x).ToArray())
            ' The first pay item sets the layer; a later one leaves it.
            Assert.Equal("PAY_ClearingGrubbing", Entities(Drawing)(0).Layer)
            PickPayItem("0285  7")
            ' Replace drops both earlier pay items and keeps only the selected one.
            Type("PELTELIN_EMX_ReplacesPayitems", h(0), "", "SAVE")
        End Using
        Dim line = Entities(Drawing)(0)
        Assert.Equal({"0285  7"}, PayItems(line))
        ' Unlike a later append, Replace sets the layer from the new pay item.
        Assert.Equal("PAY_OptionalBase", line.Layer)
    End Sub

    <Fact>
    Public Sub AppendsPayitems_ToSeveralEntities_EachKeepsItsOwnData()
        Dim h = EntityHandles()
        Using d = Driver()
            Run("EMX")
            PickPayItem("0110  1  1")
            Type("PELTELIN_EMX_AppendsPayitems", h(0), "")
            PickPayItem("0120  1")
            ' h(1) and h(0) are picked together; h(0) already holds "0110  1  1" from the first
            ' append.
            Type("PELTELIN_EMX_AppendsPayitems", h(1), h(0), "", "SAVE")
        End Using
        Dim e = Entities(Drawing)
        Assert.Equal({"0110  1  1", "0120  1"}, PayItems(e(0)).OrderBy(Function(x) x).ToArray())
        ' h(0) keeps the layer of its first pay item, while h(1) takes the layer of "0120  1".
        Assert.Equal("PAY_ClearingGrubbing", e(0).Layer)
        Assert.Equal({"0120  1"}, PayItems(e(1)))
        Assert.Equal("PAY_Excavation", e(1).Layer)
    End Sub

    <Fact>
    Public Sub RemovePayItems_TakesOffTheSelectedPayItemOnly()
        Dim h = EntityHandles()
        Using d = Driver()
            Run("EMX")
            PickPayItem("0110  1  1")
            Type("PELTELIN_EMX_AppendsPayitems", h(0), "")
            PickPayItem("0120  1")
            Type("PELTELIN_EMX_AppendsPayitems", h(0), "")
            ' Selecting "0110  1  1" again chooses which pay item Remove takes off.
            PickPayItem("0110  1  1")
            Dim text = Type("PELTELIN_EMX_RemovePayItems", h(0), "", "SAVE")
            Assert.Contains("Pay item removed from entity.", text)
        End Using
        Assert.Equal({"0120  1"}, PayItems(Entities(Drawing)(0)))
    End Sub

    <Fact>
    Public Sub RemovePayItems_TheOnlyPayItem_LeavesNoPayItemData()
        Dim h = EntityHandles()
        Using d = Driver()
            Run("EMX")
            PickPayItem("0110  1  1")
            Type("PELTELIN_EMX_AppendsPayitems", h(0), "")
            Dim text = Type("PELTELIN_EMX_RemovePayItems", h(0), "", "SAVE")
            Assert.Contains("Pay item removed from entity.", text)
        End Using
        ' Removing the only pay item drops every application section, not just the pay item
        ' string.
        Assert.Empty(Apps(Entities(Drawing)(0)))
    End Sub

    <Fact>
    Public Sub RemovesAllPayitemData_ClearsEveryPayItemApplication()
        Dim h = EntityHandles()
        Using d = Driver()
            Run("EMX")
            PickPayItem("0110  1  1")
            ' Both entities get the pay item, so the second shows the command touches only what
            ' was picked.
            Type("PELTELIN_EMX_AppendsPayitems", h(0), h(1), "")
            Dim text = Type("PELTELIN_EMX_RemovesAllPayitemData", h(0), "", "SAVE")
            Assert.Contains("Pay item data removed from entity.", text)
        End Using
        Dim e = Entities(Drawing)
        Assert.Empty(Apps(e(0)))
        ' h(1), not picked, keeps its pay item.
        Assert.Equal({"0110  1  1"}, PayItems(e(1)))
    End Sub

    <Fact>
    Public Sub RemovesAllPayitemData_OnAnEntityWithoutPayItems_FindsNothingEligible()
        Dim h = EntityHandles()
        Dim text As String
        Using d = Driver()
            Run("EMX")
            ' h(1) has no pay item data, so there is nothing to remove.
            text = Type("PELTELIN_EMX_RemovesAllPayitemData", h(1), "")
        End Using
        Assert.Contains("No eligible entities selected.", text)
    End Sub

    <Fact>
    Public Sub MatchProperties_CopiesTheSourcePayItemsToTheTargets()
        Dim h = EntityHandles()
        Using d = Driver()
            Run("EMX")
            PickPayItem("0285  7")
            Type("PELTELIN_EMX_AppendsPayitems", h(0), "")
            ' The first pick is the source and the following picks are the targets.
            Type("PELTELIN_EMX_MatchProperties", h(0), h(1), "", "SAVE")
        End Using
        Dim e = Entities(Drawing)
        Assert.Equal({"0285  7"}, PayItems(e(1)))
    End Sub

    <Fact>
    Public Sub IdentifyEntity_ListsTheEntityPayItemsInThePalette()
        Dim h = EntityHandles()
        Using d = Driver()
            Run("EMX")
            PickPayItem("0120  1")
            Type("PELTELIN_EMX_AppendsPayitems", h(0), "")
            ' Emptied so any rows found afterwards come from the identify command.
            Member(Of ListView)(moduleMain.frmMain, "ListViewProperties").Items.Clear()
            Type("PELTELIN_EMX_IdentifyEntity", h(0), "")
            Assert.Null(Session.LastError)
        End Using
        Dim rows = Member(Of ListView)(moduleMain.frmMain, "ListViewProperties").Items.Cast(Of ListViewItem)().Select(Function(i) i.Text & "=" & If(i.SubItems.Count > 1, i.SubItems(1).Text, "")).ToArray()
        Assert.Contains(rows, Function(r) r.Contains("0120  1"))
        ' "REGULAR EXCAVATION" is the description stored with "0120  1".
        Assert.Contains(rows, Function(r) r.Contains("REGULAR EXCAVATION"))
    End Sub

    <Fact>
    Public Sub AnotherDrawingOpened_TheCommandsWorkOnIt()
        ' A copy of the test's drawing, with the same handles, so h(1) names the circle in both.
        Dim other = Path.Combine(Dir, "other.dwg")
        File.Copy(Drawing, other)
        Dim h = EntityHandles()
        Using d = Driver()
            Run("EMX")
            PickPayItem("0120  1")
            ' OPEN switches the active document before the command runs, so the pick of h(1) is
            ' made in the copy.
            Type("OPEN " & other, "PELTELIN_EMX_AppendsPayitems", h(1), "", "SAVE")
        End Using
        ' The palette follows the active drawing: the circle of the other drawing has the pay item, the first is untouched.
        Assert.Equal(other, moduleMain.doc.Name)
        ' The copy's circle has the pay item.
        Assert.Equal({"0120  1"}, PayItems(Entities(other)(1)))
        ' No entity of the first drawing gained xdata.
        Assert.All(Entities(Drawing), Sub(x) Assert.Null(x.XData))
    End Sub
End Class
