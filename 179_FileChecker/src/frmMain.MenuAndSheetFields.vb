' Declares the menu items, list views, column headers, tab page, file dialogs and context menu
' that belong to frmMain, as fields of one part of a partial class. Option Explicit On makes every
' variable in this file need a declaration. Each field is declared WithEvents, so any method of
' frmMain that names one of these fields in a Handles clause receives that control's events. The
' fields are Nothing until an instance is assigned, and no event can reach a handler before then.
Option Explicit On

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Friend scope lets any code in the same assembly reach these controls, not only frmMain
    ''' itself.
    ''' </summary>
    Friend WithEvents MenuItemPSNamingOld As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemPSNamingNew As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemPSNamingBoth As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemReloadData As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemSeparatorReload As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemUserFeedback As System.Windows.Forms.MenuItem
    Friend WithEvents CheckBoxSIShowAllFiles As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' A ColumnHeader appears in a list only once it is added to that ListView's Columns
    ''' collection. The order of these field declarations has no effect on column order.
    ''' </summary>
    Friend WithEvents ColumnHeader82 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader124 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader125 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader126 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader127 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader128 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader129 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader130 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader131 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader132 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader133 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader134 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader135 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader136 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader137 As System.Windows.Forms.ColumnHeader
    ''' <summary>
    ''' The lists come in pairs, an "All" list and a plain one, and the same pattern repeats for the
    ''' NDX tab below.
    ''' </summary>
    Friend WithEvents ListViewSheetInfoAll As System.Windows.Forms.ListView
    Friend WithEvents ListViewSheetInfo As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader138 As System.Windows.Forms.ColumnHeader
    Friend WithEvents MenuItemTestAll As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemOpenAndTestAll As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' These short type names compile only because System.Windows.Forms is imported at project
    ''' level, since this file has no Imports statement.
    ''' </summary>
    Friend WithEvents ColumnHeader140 As ColumnHeader
    Friend WithEvents ColumnHeader141 As ColumnHeader
    Friend WithEvents MenuItemComment As MenuItem
    Friend WithEvents MenuItem5 As MenuItem
    Friend WithEvents MenuItemSeparator3 As MenuItem
    Friend WithEvents MenuItemComments As MenuItem
    Friend WithEvents MenuItemCommentsOpen As MenuItem
    Friend WithEvents MenuItemCommentsSaveAs As MenuItem
    ''' <summary>
    ''' Declaring the dialogs as fields lets one instance be reused, so its settings last between
    ''' calls to ShowDialog.
    ''' </summary>
    Friend WithEvents OpenFileDialogComments As OpenFileDialog
    Friend WithEvents SaveFileDialogComments As SaveFileDialog
    Friend WithEvents MenuItemSeparator1 As MenuItem
    Friend WithEvents MenuItemReadMeNotes As MenuItem
    Friend WithEvents MenuItem4 As MenuItem
    Friend WithEvents TabPageSheetNDX As TabPage
    Friend WithEvents ListViewSheetNDXAll As ListView
    Friend WithEvents ColumnHeader142 As ColumnHeader
    Friend WithEvents ColumnHeader143 As ColumnHeader
    Friend WithEvents ColumnHeader144 As ColumnHeader
    Friend WithEvents ColumnHeader145 As ColumnHeader
    Friend WithEvents ColumnHeader146 As ColumnHeader
    Friend WithEvents ColumnHeader147 As ColumnHeader
    Friend WithEvents ListViewSheetNDX As ListView
    Friend WithEvents ColumnHeader148 As ColumnHeader
    Friend WithEvents ColumnHeader149 As ColumnHeader
    Friend WithEvents ColumnHeader150 As ColumnHeader
    Friend WithEvents ColumnHeader151 As ColumnHeader
    Friend WithEvents ColumnHeader152 As ColumnHeader
    Friend WithEvents ColumnHeader153 As ColumnHeader
    Friend WithEvents MenuItemDigitalDelivery As MenuItem
    Friend WithEvents ContextMenu1 As ContextMenu
    Friend WithEvents MenuItemOpenLocation As MenuItem
    ''' <summary>
    ''' Assigning a new control to a WithEvents field moves the existing Handles bindings to the new
    ''' instance.
    ''' </summary>
    Friend WithEvents ColumnHeader139 As System.Windows.Forms.ColumnHeader
#End Region

End Class
