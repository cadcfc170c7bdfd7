Imports Acad
Imports Autodesk.AutoCAD.DatabaseServices
Imports EntityManagerCore
Imports Xunit

''' <summary>PELTELIN_EMX_EditEntityData: the entity's pay item in formEditEntity, changed and applied.</summary>
Public Class EditTests
    Inherits EntityManagerSession

    <Fact>
    Public Sub EditEntityData_ShowsThePayItemAndAppliesTheChanges()
        Dim h = EntityHandles()
        Using d = Driver()
            Run("EMX")
            PickPayItem("0120  1")
            ' The line is tagged with 0120 1 first, so the edit form has a pay item to show.
            Type("PELTELIN_EMX_AppendsPayitems", h(0), "")
            Type("PELTELIN_EMX_EditEntityData", h(0), "")
            ' The form is still visible after the command, so the test fills its text boxes and
            ' clicks its buttons directly.
            Dim f = moduleMain.frmEditEntity
            Assert.True(f.Visible)
            Assert.Equal("0120  1", Member(Of TextBox)(f, "TextBoxItemID").Text)
            Assert.Equal("REGULAR EXCAVATION", Member(Of TextBox)(f, "TextBoxDescription").Text)
            Member(Of TextBox)(f, "TextBoxDescription").Text = "REGULAR EXCAVATION (ROADWAY)"
            Member(Of TextBox)(f, "TextBoxQuantityFactor").Text = "2.5"
            ' Apply writes the new description and factor to the entity before Close, and SAVE
            ' puts them in the file.
            Member(Of Button)(f, "ButtonApply").PerformClick()
            Member(Of Button)(f, "ButtonClose").PerformClick()
            Type("SAVE")
        End Using
        ' StartsWith is used because the stored factor text may go on past 2.5.
        Dim x = Entities(Drawing)(0).XData.AsArray().Select(Function(v) Convert.ToString(v.Value)).ToArray()
        Assert.Contains("Description=REGULAR EXCAVATION (ROADWAY)", x)
        Assert.Contains(x, Function(v) v.StartsWith("QuantityFactor=2.5"))
    End Sub
End Class
