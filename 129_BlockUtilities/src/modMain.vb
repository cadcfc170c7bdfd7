' Supplies shared helpers for a block-listing form: it turns a block table record into a ListView
' row and registers its preview icon, keyed by block name, in the form's small and large image
' lists. It also regenerates the active drawing and posts command strings to AutoCAD through a
' native export, with InvokeCommand as the variant that discards failures.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime

Module modMain
    Public frmMain As frmShowBlocks = Nothing
    Dim lvi As ListViewItem
    ''' <summary>
    ''' Subitems are added in the order of the columns enum; the image key is set only when the
    ''' record has a preview icon.
    ''' </summary>
    Public Function ReturnLVI(ByVal frm As frmShowBlocks, ByVal btr As BlockTableRecord) As ListViewItem
        Dim lvi As New ListViewItem(btr.Name)

        lvi.Tag = btr.Name
        lvi.SubItems.Add(btr.Annotative.ToString)
        lvi.SubItems.Add(btr.BlockScaling.ToString)
        lvi.SubItems.Add(btr.IsDynamicBlock.ToString)
        lvi.SubItems.Add(SETBYGRAPHICS)
        lvi.SubItems.Add(SETBYGRAPHICS)
        If btr.HasPreviewIcon Then
            frm.ImageListSmall.Images.Add(btr.Name, btr.PreviewIcon)
            frm.ImageListLarge.Images.Add(btr.Name, btr.PreviewIcon)
            lvi.ImageKey = btr.Name
        End If
        Return lvi
    End Function
    Public Sub Regen()
        Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument

        acDoc.Editor.Regen()
    End Sub
    Public Sub PostCommand(ByVal command As String)
        Try
            NativeMethods.acedPostCommand64(command)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Throw
        Catch ex As System.Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' PostCommand rethrows every exception unchanged, so only this wrapper hides failures from
    ''' callers.
    ''' </summary>
    Public Sub InvokeCommand(ByVal command As String)
        Try
            PostCommand(command)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Exit Sub
        Catch ex As System.Exception
            Exit Sub
        End Try
    End Sub

    Enum columns
        name = 0
        annotative = 1
        scaling = 2
        [dynamic] = 3
        scale = 4
        rotation = 5

    End Enum
    Public Const SETBYGRAPHICS As String = "Graphics"

    Public Class NativeMethods
        ''' <summary>
        ''' Binds by the exported symbol name, and Auto passes the string as Unicode.
        ''' </summary>
        Public Declare Auto Function acedPostCommand64 Lib "accore.dll" Alias "?acedPostCommand@@YAHPEB_W@Z" (ByVal strExpr As String) As Integer
    End Class
End Module
