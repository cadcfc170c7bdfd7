' Declares, as fields of the main form, the list views, column headers, tab controls, tab pages,
' check boxes and combo box used to show file lists and QC report rows. Each field is Friend
' WithEvents, so other code in the same assembly can reach it. Assigning a control to one of these
' fields attaches every method that names the field in a Handles clause, and reassigning the field
' detaches those methods from the old control. Each field is Nothing until a control is assigned,
' so reading a member through it before then throws a NullReferenceException. Option Explicit and
' Option Strict apply to this file only: every variable must be declared, and implicit narrowing
' conversions and late binding are compile errors.
Option Explicit On
Option Strict On

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' A header appears in a list view only after it is added to that view's Columns collection;
    ''' grouping the fields here does not link them.
    ''' </summary>
    Friend WithEvents ListViewMSFileNames As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeaderMSFileName As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderMSFolderName As System.Windows.Forms.ColumnHeader
    Friend WithEvents ListViewMSFileNamesAll As System.Windows.Forms.ListView
    ''' <summary>
    ''' Numbered header names give no hint of their column, so which view and position each one
    ''' belongs to is set only where it is added to a Columns collection.
    ''' </summary>
    Friend WithEvents ColumnHeader11 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader12 As System.Windows.Forms.ColumnHeader
    Friend WithEvents CheckBoxMSShowAll As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxShowAllFiles As System.Windows.Forms.CheckBox
    Friend WithEvents TabControlMicroStation As System.Windows.Forms.TabControl
    ''' <summary>
    ''' A TabPage is shown only after it is added to a TabControl's TabPages collection, and a list
    ''' view is shown on a page only after it is added to that page's Controls.
    ''' </summary>
    Friend WithEvents TabPageInvalidFilenames As System.Windows.Forms.TabPage
    Friend WithEvents TabPageQCReport As System.Windows.Forms.TabPage
    Friend WithEvents ListViewQCReport As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeaderQCFilename As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderQCFolderPath As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderQCPercentCompliance As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderQCPercentAddedSince As System.Windows.Forms.ColumnHeader
    Friend WithEvents TabControlFolders As System.Windows.Forms.TabControl
    ''' <summary>
    ''' Being WithEvents, the combo box can have its SelectedIndexChanged handled through a Handles
    ''' clause that names this field.
    ''' </summary>
    Friend WithEvents ComboBoxQCFileList As System.Windows.Forms.ComboBox
    Friend WithEvents ColumnHeaderQCUser As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderQCDateTime As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderRuleFile As System.Windows.Forms.ColumnHeader
    Friend WithEvents CheckBoxPeddsShowAll As System.Windows.Forms.CheckBox
    Friend WithEvents TabControlPeddsFiles As System.Windows.Forms.TabControl
    Friend WithEvents TabPageManifestFiles As System.Windows.Forms.TabPage
    Friend WithEvents TabPageSignatureFiles As System.Windows.Forms.TabPage
    Friend WithEvents ListViewPeddsAll As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeaderPeddsFileName As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderPeddsFolderPath As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderPeddsStatus As System.Windows.Forms.ColumnHeader
    Friend WithEvents ListViewPedds As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader13 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader14 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader15 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ListViewSignatureFilesAll As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader16 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader17 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader18 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ListViewSignatureFiles As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader19 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader20 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader21 As System.Windows.Forms.ColumnHeader
    Friend WithEvents TabPageDiskFiles As System.Windows.Forms.TabPage
    Friend WithEvents ListViewDiskFilesAll As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader22 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader23 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader24 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ListViewDiskFiles As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader25 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader26 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader27 As System.Windows.Forms.ColumnHeader
    ''' <summary>
    ''' These two QC headers are declared apart from the other QC headers, but field order has no
    ''' effect on display: column order follows each header's place in the view's Columns
    ''' collection.
    ''' </summary>
    Friend WithEvents ColumnHeaderQCCritical As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderQCStatus As System.Windows.Forms.ColumnHeader
    Friend WithEvents TabPageRequiredEDFiles As System.Windows.Forms.TabPage
    Friend WithEvents ListViewRequiredEDFiles As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader28 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader29 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader30 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader31 As System.Windows.Forms.ColumnHeader
    Friend WithEvents TabPageFileSearch As System.Windows.Forms.TabPage
    Friend WithEvents ListViewSearchResults As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader32 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader33 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader34 As System.Windows.Forms.ColumnHeader
    ''' <summary>
    ''' Renaming any field here means updating every Handles clause and reference that uses it,
    ''' because WithEvents handlers bind to the field by name at compile time.
    ''' </summary>
    Friend WithEvents ColumnHeader35 As System.Windows.Forms.ColumnHeader
End Class
