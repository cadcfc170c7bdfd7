' Sets up the main window of a file-checking tool, which shows its results as trees and lists on
' nested tab pages. The constructor fills the form's working state first and then calls
' InitializeComponent, which builds the controls declared below. Dispose releases the designer's
' component container before the base form cleans itself up. Each control is a WithEvents field,
' so its events can be bound to handlers by Handles clauses anywhere in this partial class.
Imports System.IO
Imports System.Security.Cryptography
Imports Microsoft.Win32
Imports System.Collections.Generic
Imports System.Xml.XPath
Imports System.ComponentModel
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        ' All eight tab flags start False, and they are set before InitializeComponent, so they
        ' already hold known values if any handler reads them while the controls are being built.
        Me.TabDirectoryStructure = False
        Me.TabProjectFiles = False
        Me.TabMicroStationFiles = False
        Me.TabPeddsFiles = False
        Me.TabQCReport = False
        Me.TabFileSearch = False
        Me.TabSheetInfo = False
        Me.TabFileDistribution = False
        ' A bare Control is assigned here so that cDistribution refers to an object rather than
        ' Nothing from the moment the form exists.
        Me.cDistribution = New System.Windows.Forms.Control()
        ' A SortedList keeps its entries ordered by key, and adding a key that is already present
        ' throws an ArgumentException.
        Me.Comments = New System.Collections.SortedList()
        ' Both note flags start True.
        Me.ShowNote = True
        Me.ShowNote2 = True
        ' The doubled quotes put a literal quote mark inside a VB string, so the text reads "Show
        ' All Files" with quotes around it.
        Me.Note1 = "The ""Show All Files"" checkbox, displays every file tested in this catagory. The files displayed in green are for reference only. The files in other colors did not pass rules currently installed for FileChecker. You should review the status of each file, particularly those in red, and determine if action is required."
        ' This note covers the sheet listing and uses the same doubled-quote escaping as Note1.
        Me.Note2 = "The ""Show All Sheets"" checkbox, displays every file found in the project Index.xml. The files displayed in green, passed all tests. Items found in the ""Show All Sheets"" list, are in the Index.xml database, but not in the ProjectIndex.xml. These files are listed for informational purposes only."
        ' SelectedNode starts as Nothing, so any code that reads it must handle Nothing until a
        ' node has been assigned.
        Me.SelectedNode = Nothing

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The disposing argument is True only when Dispose is called explicitly, so managed
        ' components are released only then and not during finalization.
        If disposing Then
            ' The component container can be Nothing, and this check keeps the cleanup from
            ' failing in that case.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' The base call runs whatever the value of disposing, so the form's own handle and child
        ' controls are still released.
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' These controls are created and laid out by InitializeComponent, and WithEvents lets methods
    ''' handle their events through Handles clauses.
    ''' </summary>
    Friend WithEvents TabPageDirectoryStructure As System.Windows.Forms.TabPage
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TreeViewFolderTemplate As System.Windows.Forms.TreeView
    Friend WithEvents TreeViewProject As System.Windows.Forms.TreeView
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents StatusBar1 As System.Windows.Forms.StatusBar
    Friend WithEvents TabPageMissingFolders As System.Windows.Forms.TabPage
    Friend WithEvents TabPageExtraneousFolders As System.Windows.Forms.TabPage
    Friend WithEvents TabPageInvalidFolders As System.Windows.Forms.TabPage
    ''' <summary>
    ''' MainMenu and MenuItem are the classic Windows Forms menu classes, and the form's menu bar is
    ''' built from them.
    ''' </summary>
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemOpen As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemExit As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemAbout As System.Windows.Forms.MenuItem
    Friend WithEvents ListViewInvalidFolderNames As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeaderFolderName As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderErrorMessage As System.Windows.Forms.ColumnHeader
    Friend WithEvents FolderBrowserDialogProjectRoot As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents TabPageProjectFiles As System.Windows.Forms.TabPage
    Friend WithEvents TabPageMicroStationFiles As System.Windows.Forms.TabPage
    Friend WithEvents TabPagePeddsFiles As System.Windows.Forms.TabPage
    Friend WithEvents MenuItemSeparator2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemFile1 As System.Windows.Forms.MenuItem
    Friend WithEvents ListViewExtraneous As System.Windows.Forms.ListView
    Friend WithEvents ListViewMissing As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeaderMissingFolders As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderExtraneous As System.Windows.Forms.ColumnHeader
    ''' <summary>
    ''' TabControlMain is the top-level tab container, while TabControlProjectFiles holds the
    ''' project-file result pages.
    ''' </summary>
    Friend WithEvents TabControlMain As System.Windows.Forms.TabControl
    Friend WithEvents TabControlProjectFiles As System.Windows.Forms.TabControl
    Friend WithEvents TabPageInvalidFiles As System.Windows.Forms.TabPage
    Friend WithEvents TabPageDuplicateFileNames As System.Windows.Forms.TabPage
    Friend WithEvents TabPageDuplicateFileData As System.Windows.Forms.TabPage
    Friend WithEvents ColumnHeaderFileName As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderFolderPath As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderFileSize As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderErrorMessage1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ListViewProjectFiles As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeaderFileName1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderFolderPath1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderFileName2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderFolderPath2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderSHACode2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderSHA1Code As System.Windows.Forms.ColumnHeader
    ''' <summary>
    ''' ProgressBar1 is the form's single progress indicator, and StatusBar1 is the strip along the
    ''' bottom of the window.
    ''' </summary>
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ListViewProjectFilesAll As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader6 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader7 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader8 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader9 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader10 As System.Windows.Forms.ColumnHeader
    ''' <summary>
    ''' The duplicate-data and duplicate-name results each have two list views, one with an All
    ''' suffix and one without.
    ''' </summary>
    Friend WithEvents ListViewDuplicateFileDataAll As System.Windows.Forms.ListView
    Friend WithEvents ListViewDuplicateFileNamesAll As System.Windows.Forms.ListView
    Friend WithEvents ListViewDuplicateFileNames As System.Windows.Forms.ListView
    Friend WithEvents ListViewDuplicateFileData As System.Windows.Forms.ListView

#End Region
End Class
