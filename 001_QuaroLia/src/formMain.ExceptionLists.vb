' Handles the exception lists and the combo boxes in the main form: selecting a row shows its
' current values, and changing an "original" choice proposes the matching "converted" one. A row
' handler first resets each combo to index 0 and then selects the row's value in the converted
' list, or failing that in the original list. Setting an original combo raises its
' SelectedIndexChanged handler, which looks the value up in ConversionRules and moves the paired
' converted combo to that rule's target. Column clicks on the three lists sort them through
' ListViewItemComparer.
Imports System.IO, System.Reflection
Imports DocumentFormat.OpenXml.Office2010.Excel
Imports Bentley.InRoads
Imports Bentley.InRoads.Sdk
Imports Bentley.InRoads.Sdk.Geometry
Imports Bentley.InRoads.Sdk.File
Imports Bentley.InRoads.Sdk.Cogo
Imports Bentley.InRoads.Sdk.Geometry.Horizontal
Imports Bentley.InRoads.Sdk.Geometry.Vertical
Imports Bentley.MicroStation.Windows.Helper
Imports Bentley.Interop.MicroStationDGN
Imports Bentley.MicroStation.InteropServices.Events
Imports Bentley.MicroStation
Imports Bentley.MicroStation.InteropServices
Imports Bentley

Partial Public Class formMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Subitem column indexes for a row in the point exception list.
    ''' </summary>
    Public Enum siPoint
        Name
        FeatureDefinitions
        StyleConstraints
    End Enum

    ''' <summary>
    ''' Subitem column indexes for a row in the component exception list.
    ''' </summary>
    Public Enum siComponent
        Name
        StyleConstraints
        Materials
    End Enum

    ''' <summary>
    ''' Clearing the selection also raises this event, so the early return leaves the combos as they
    ''' were.
    ''' </summary>
    Private Sub ListViewComponentExceptions_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListViewComponentExceptions.SelectedIndexChanged
        Dim listView As ListView = CType(sender, ListView)

        If listView.SelectedItems.Count < 1 Then
            Return
        End If

        Dim name As String
        Dim i As Integer

        ' Each original combo is reset before its converted partner, because the original's change
        ' handler can move the converted combo and the reset that follows puts it back at 0.
        ComboBoxEndConditionTargetOriginal.SelectedIndex = 0
        ComboBoxEndConditionTargetConverted.SelectedIndex = 0
        ComboBoxMaterialsOriginal.SelectedIndex = 0
        ComboBoxMaterialsConverted.SelectedIndex = 0

        Dim lvi As ListViewItem = listView.SelectedItems(0)

        name = lvi.SubItems(siComponent.Materials).Text
        i = ComboBoxMaterialsConverted.Items.IndexOf(name)
        ' A match at index 0 or no match (-1) fails the i > 0 test, so index 0 only ever works as
        ' the reset state. A match only in the original combo triggers its handler, which then
        ' picks the converted value from the rules.
        If i > 0 Then
            ComboBoxMaterialsConverted.SelectedIndex = i
        Else
            i = ComboBoxMaterialsOriginal.Items.IndexOf(name)
            If i > 0 Then
                ComboBoxMaterialsOriginal.SelectedIndex = i
            End If
        End If

        name = lvi.SubItems(siComponent.StyleConstraints).Text
        i = ComboBoxEndConditionTargetConverted.Items.IndexOf(name)
        If i > 0 Then
            ComboBoxEndConditionTargetConverted.SelectedIndex = i
        Else
            i = ComboBoxEndConditionTargetOriginal.Items.IndexOf(name)
            If i > 0 Then
                ComboBoxEndConditionTargetOriginal.SelectedIndex = i
            End If
        End If
    End Sub

    Private Sub ListViewPointExceptions_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListViewPointExceptions.SelectedIndexChanged
        Dim listView As ListView = CType(sender, ListView)

        If listView.SelectedItems.Count < 1 Then
            Return
        End If

        Dim name As String
        Dim i As Integer

        ' Same reset order as the component handler, for the same reason.
        ComboBoxFeatureDefinitionsOriginal.SelectedIndex = 0
        ComboBoxFeatureDefinitionsConverted.SelectedIndex = 0
        ComboBoxStyleConstraintNamesOriginal.SelectedIndex = 0
        ComboBoxStyleConstraintNamesConverted.SelectedIndex = 0

        Dim lvi As ListViewItem = listView.SelectedItems(0)

        name = lvi.SubItems(siPoint.FeatureDefinitions).Text
        i = ComboBoxFeatureDefinitionsConverted.Items.IndexOf(name)
        If i > 0 Then
            ComboBoxFeatureDefinitionsConverted.SelectedIndex = i   'Point
        Else
            i = ComboBoxFeatureDefinitionsOriginal.Items.IndexOf(name)
            If i > 0 Then
                ComboBoxFeatureDefinitionsOriginal.SelectedIndex = i   'Point
            End If
        End If

        name = lvi.SubItems(siPoint.StyleConstraints).Text
        i = ComboBoxStyleConstraintNamesConverted.Items.IndexOf(name)
        If i > 0 Then
            ComboBoxStyleConstraintNamesConverted.SelectedIndex = i   'Point
        Else
            i = ComboBoxStyleConstraintNamesOriginal.Items.IndexOf(name)
            If i > 0 Then
                ComboBoxStyleConstraintNamesOriginal.SelectedIndex = i   'Point
            End If
        End If
    End Sub

    ''' <summary>
    ''' One handler serves all three lists. A new comparer is attached for the clicked column, and
    ''' the direction is taken from the list's Sorting property when each comparison runs. The first
    ''' click on a list still at SortOrder.None gives Ascending.
    ''' </summary>
    Private Sub ListViewChangeList_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ListViewChangeList.ColumnClick, ListViewPointExceptions.ColumnClick, ListViewComponentExceptions.ColumnClick
        Dim listView As ListView = CType(sender, ListView)

        '// Sort the items in the list in ascending or descending order.
        With listView
            '// Set the ListViewItemSorter property to a new ListViewItemComparer
            '// object to sort the items in the ListView.
            .ListViewItemSorter = New ListViewItemComparer(e.Column)

            '// Toggle the Boolean variable for sort direction.
            If .Sorting = SortOrder.Ascending Then
                .Sorting = SortOrder.Descending
            Else
                .Sorting = SortOrder.Ascending
            End If

            '// Call the sort method to manually sort.
            .Sort()
        End With
    End Sub

    Private Sub ComboBoxTargetNamesOriginal_Exceptions_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxTargetNamesOriginalExceptions.SelectedIndexChanged
        Dim cb As ComboBox = CType(sender, ComboBox)
        ' An original name with no rule leaves the converted combo unchanged.
        Dim target As classConversionRules.classDefaultTargetName = ConversionRules.getDefaultTargetName(cb.SelectedItem.ToString)
        If target IsNot Nothing Then
            ' A rule whose target is missing from the converted combo gives IndexOf -1, which
            ' clears the selection.
            ComboBoxTargetNamesConvertedExceptions.SelectedIndex = ComboBoxTargetNamesConvertedExceptions.Items.IndexOf(target.FDOTSS3TargetName)
        End If
    End Sub

    Private Sub ComboBoxFeatureDefinitionsOriginal_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxFeatureDefinitionsOriginal.SelectedIndexChanged
        Dim cb As ComboBox = CType(sender, ComboBox)
        Dim target As classConversionRules.classDefaultStyle = ConversionRules.getDefaultStyle(cb.SelectedItem.ToString)
        If target IsNot Nothing Then
            ComboBoxFeatureDefinitionsConverted.SelectedIndex = ComboBoxFeatureDefinitionsConverted.Items.IndexOf(target.FDOTSS3Style)
        End If
    End Sub

    Private Sub ComboBoxStyleConstraintNamesOriginal_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxStyleConstraintNamesOriginal.SelectedIndexChanged
        Dim cb As ComboBox = CType(sender, ComboBox)
        Dim target As classConversionRules.classDefaultStyleConstraintName = ConversionRules.getPointStyleConstraintName(cb.SelectedItem.ToString)
        If target IsNot Nothing Then
            ComboBoxStyleConstraintNamesConverted.SelectedIndex = ComboBoxStyleConstraintNamesConverted.Items.IndexOf(target.FDOTSS3StyleConstraintName)
        End If
    End Sub

    Private Sub ComboBoxEndConditionTargetOriginal_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxEndConditionTargetOriginal.SelectedIndexChanged
        Dim cb As ComboBox = CType(sender, ComboBox)
        ' End-condition targets are looked up with the same point style constraint rules as the
        ' point exception combos.
        Dim target As classConversionRules.classDefaultStyleConstraintName = ConversionRules.getPointStyleConstraintName(cb.SelectedItem.ToString)
        If target IsNot Nothing Then
            ComboBoxEndConditionTargetConverted.SelectedIndex = ComboBoxEndConditionTargetConverted.Items.IndexOf(target.FDOTSS3StyleConstraintName)
        End If
    End Sub

    Private Sub ComboBoxMaterialsOriginal_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxMaterialsOriginal.SelectedIndexChanged
        Dim cb As ComboBox = CType(sender, ComboBox)
        Dim target As classConversionRules.classDefaultMaterial = ConversionRules.getComponentMaterial(cb.SelectedItem.ToString)
        If target IsNot Nothing Then
            ComboBoxMaterialsConverted.SelectedIndex = ComboBoxMaterialsConverted.Items.IndexOf(target.FDOTSS3Material)
        End If
    End Sub
End Class

''' <summary>
''' Compares two ListViewItems by the text of one subitem column.
''' </summary>
Public Class ListViewItemComparer
    Implements IComparer
    ''' <summary>
    ''' Column index into SubItems; 0 is the item's own text.
    ''' </summary>
    Private col As Integer
    Public Sub New()
        col = 0
    End Sub
    Public Sub New(column As Integer)
        col = column
    End Sub
    ''' <summary>
    ''' Direction is read from the owning ListView at each call, and descending simply swaps the
    ''' operands. String.Compare is culture-aware text comparison, so numbers sort as text; for
    ''' example, "10" comes before "9".
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        If CType(x, ListViewItem).ListView.Sorting = SortOrder.Ascending Then
            Return [String].Compare(CType(x, ListViewItem).SubItems(col).Text, CType(y, ListViewItem).SubItems(col).Text)
        Else
            Return [String].Compare(CType(y, ListViewItem).SubItems(col).Text, CType(x, ListViewItem).SubItems(col).Text)
        End If
    End Function
End Class
