' Declares fields for a designer-generated Windows Forms user control: event-bound menu items, a
' checkbox and a toolbar button, plus private state for list views, tree nodes awaiting updates
' and text back colours; it holds no methods.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.Civil
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports DrawBlockGroupTool
Imports PELTELIN.CADD.Civil3D
Imports PavementMarkingTool

Namespace EntityManager
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class UCEntityManager
    Inherits System.Windows.Forms.UserControl

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods of this class attach with Handles clauses, and assigning a new
    ''' object to one of these fields moves those handlers to it.
    ''' </summary>
    Friend WithEvents ToolStripMenuItemSelectEntities As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemSetLayerOnly As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemDebug As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FindAreaByIDToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemRemovePayItemFromEntities As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PayItemExceptionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator14 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItemSelectedPayItemsListActive As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparatorSelectedPayItemsListisActive As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CheckBoxDrawWithCheckedPayItems As System.Windows.Forms.CheckBox
    Friend WithEvents ReferenceGuideToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripButtonMatchProp As System.Windows.Forms.ToolStripButton

    Private SearchTextBackcolor As Color
    Private FilterTextBackcolor As Color

    ''' <summary>
    ''' Holds Nothing until assigned, since no list view is set at construction.
    ''' </summary>
    Private LastListView As ListView
    Private Const MAX_LIST As Integer = 9
    ''' <summary>
    ''' Declared without bounds, so the array is Nothing until it is sized with ReDim or assigned.
    ''' </summary>
    Private plvi() As ListViewItem
    ''' <summary>
    ''' Public and not created here, so callers see Nothing until a list is assigned.
    ''' </summary>
    Public NodesNeedUpdating As List(Of TreeNode)

    Private Const MAXSAVED As Integer = 10

    ''' <summary>
    ''' Typed as the base ToolStripItem, so a menu item, button or separator can be assigned and
    ''' still keep its WithEvents binding.
    ''' </summary>
    Friend WithEvents tsi1 As ToolStripItem
    Friend WithEvents tsi2 As ToolStripItem
    Friend WithEvents tsi3 As ToolStripItem
    Friend WithEvents tsi4 As ToolStripItem
    Friend WithEvents tsi5 As ToolStripItem

End Class
End Namespace
