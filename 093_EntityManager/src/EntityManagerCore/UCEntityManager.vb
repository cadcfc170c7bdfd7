' Declares the fields of a Windows Forms user control. These are the designer-generated buttons,
' tool strip items, tree view, image list, panel and check box, plus a few private colours, a list
' view reference, an item array and a public list of tree nodes.
Namespace EntityManagerCore
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class UCEntityManager
    Inherits System.Windows.Forms.UserControl

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' WithEvents lets methods with Handles clauses receive these controls' events, and Friend
    ''' keeps them visible to the rest of the assembly.
    ''' </summary>
    Friend WithEvents ButtonRefreshAlignments As Button
    Friend WithEvents ToolStripMenuItemIDAreaDelete As ToolStripMenuItem
    Friend WithEvents ToolStripButton1 As ToolStripButton
    Friend WithEvents ToolStripButton2 As ToolStripButton
    Friend WithEvents ToolStripButtonFillRegion As ToolStripSplitButton
    Friend WithEvents TreeViewAlignments As TreeView
    Friend WithEvents ImageListAlignments As ImageList
    Friend WithEvents Panel1 As Panel
    Friend WithEvents ToolStripButtonFillRegion1 As ToolStripButton
    Friend WithEvents ToolStripSeparator10 As ToolStripSeparator
    Friend WithEvents ToolStripMenuItemSelectEntities As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemSetLayerOnly As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemDebug As ToolStripMenuItem
    Friend WithEvents FindAreaByIDToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemRemovePayItemFromEntities As ToolStripMenuItem
    Friend WithEvents PayItemExceptionsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator14 As ToolStripSeparator
    Friend WithEvents ToolStripMenuItemSelectedPayItemsListActive As ToolStripMenuItem
    Friend WithEvents ToolStripSeparatorSelectedPayItemsListisActive As ToolStripSeparator
    Friend WithEvents CheckBoxDrawWithCheckedPayItems As CheckBox
    Friend WithEvents ReferenceGuideToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripButtonMatchProp As ToolStripButton

    ''' <summary>
    ''' Color is a structure, so both fields hold Color.Empty until assigned.
    ''' </summary>
    Private SearchTextBackcolor As Color
    Private FilterTextBackcolor As Color
    Private LastListView As ListView
    Private Const MAX_LIST As Integer = 9
    ''' <summary>
    ''' No bounds are declared, so the array is Nothing until it is assigned or ReDim'd.
    ''' </summary>
    Private plvi() As ListViewItem
    ''' <summary>
    ''' Public and Nothing until a list is created, so callers must check before adding nodes.
    ''' </summary>
    Public NodesNeedUpdating As List(Of TreeNode)
    Private Const MAXSAVED As Integer = 10
    ''' <summary>
    ''' Typed as the base ToolStripItem, so any item kind can be assigned, and Handles clauses
    ''' rewire when the field is reassigned.
    ''' </summary>
    Friend WithEvents tsi1 As ToolStripItem
    Friend WithEvents tsi2 As ToolStripItem
    Friend WithEvents tsi3 As ToolStripItem
    Friend WithEvents tsi4 As ToolStripItem
    Friend WithEvents tsi5 As ToolStripItem

End Class

End Namespace
