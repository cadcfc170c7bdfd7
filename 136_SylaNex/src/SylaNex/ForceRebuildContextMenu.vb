' Adds a right-click menu entry for corridor objects that makes each selected corridor count as
' modified without changing its geometry. Attach builds the menu item and registers it for the
' Corridor class. Detach unregisters the same shared extension, so Attach must have run first.
' When the entry is clicked, the handler moves the start station of the first baseline region
' forward by one and back again, committing each change in its own nested transaction.
Imports Autodesk.Civil
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.Runtime


Namespace SylaNex
Public Class ForceRebuildContextMenu
    ''' <summary>
    ''' Kept in a shared field so that Detach passes the same instance that Attach registered.
    ''' </summary>
    Private Shared menuExtension As ContextMenuExtension

    Friend Shared Sub Attach()
        ' Create new context menu
        menuExtension = New ContextMenuExtension()

        ' Create menu item
        Dim item As New MenuItem("Mark Corridor for Rebuild")

        ' Event handler
        AddHandler item.Click, AddressOf item_Click

        ' Add menu item and add to object context menu
        menuExtension.MenuItems.Add(item)
        Application.AddObjectContextMenuExtension(RXClass.GetClass(GetType(Corridor)), menuExtension)
    End Sub

    Friend Shared Sub Detach()
        Application.RemoveObjectContextMenuExtension(RXClass.GetClass(GetType(Corridor)), menuExtension)
    End Sub

    ''' <summary>
    ''' One document lock and one outer transaction cover all selected objects, and a cancelled
    ''' selection does nothing.
    ''' </summary>
    Friend Shared Sub item_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim selRes As PromptSelectionResult = doc.Editor.GetSelection()
        If selRes.Status = PromptStatus.OK Then
            Using doc.LockDocument()
                Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
                    For Each corrId As ObjectId In selRes.Value.GetObjectIds

                        ' Selected objects that are not corridors, or that have no baseline region,
                        ' are skipped; only the first region of the first baseline is touched.
                        If Not corrId.ObjectClass.IsDerivedFrom(RXClass.GetClass(GetType(Corridor))) Then Continue For
                        Dim selCorr As Corridor = CType(tr.GetObject(corrId, OpenMode.ForWrite), Corridor)
                        If selCorr.Baselines.Count = 0 Then Continue For
                        Dim bas As BaselineRegionCollection = selCorr.Baselines(0).BaselineRegions
                        If bas.Count = 0 Then Continue For

                        Dim stStation As Double = bas.Item(0).StartStation
                        Dim corr As Corridor = DirectCast(tr.GetObject(corrId, OpenMode.ForWrite), Corridor)
                        ' Example: a region starting at 100.0 is set to 101.0 and committed, then
                        ' set back to 100.0 and committed, so the final station equals the
                        ' original while the corridor has still been written twice.
                        Using tr2 As Transaction = doc.Database.TransactionManager.StartTransaction()
                            bas.Item(0).StartStation = stStation + 1.0
                            tr2.Commit()
                        End Using
                        Using tr3 As Transaction = doc.Database.TransactionManager.StartTransaction()
                            bas.Item(0).StartStation = stStation
                            tr3.Commit()
                        End Using
                    Next
                    tr.Commit()
                End Using
            End Using
        End If
    End Sub
End Class
End Namespace
