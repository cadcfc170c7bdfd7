Imports System.ComponentModel
Imports PELTELIN.Base.Common
Imports Microsoft.VisualBasic
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Windows
Imports ais = Autodesk.AutoCAD.ApplicationServices
Imports db = Autodesk.AutoCAD.DatabaseServices
Imports PELTELIN.CADD.Civil3D

Namespace EntityManagerCore
Partial Public Class UCEntityManager
    Inherits System.Windows.Forms.UserControl

    Public Shared SearchTextPrompt As String = ""
    Public Shared FilterTextPrompt As String = ""

    Private Shared _img As Global.Autodesk.AutoCAD.GraphicsInterface.ImageBGRA32 = Nothing
    ' Constructor
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally still runs the base Dispose if disposing components throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer

#Disable Warning IDE1006 ' Naming Styles

    Private Title As String = "Entity Manager"
    Private Initialized As Boolean = False
    Private ListViewProcessing As Boolean = False
    ''' <summary>
    ''' Field initializers run before InitializeComponent, so ListViewPayitems is still Nothing here
    ''' and this starts as Nothing.
    ''' </summary>
    Public CurrentListView As ListView = ListViewPayitems

#Enable Warning IDE1006 ' Naming Styles
    ''' <summary>
    ''' Upper bound 2 gives three slots.
    ''' </summary>
    Private selectedLVIs(2) As ListViewItem
    ''' <summary>
    ''' VB bounds are upper indices: MAXSAVED - 1 gives ten slots, 0 to 9.
    ''' </summary>
    Public selectedLVIs1(MAXSAVED - 1) As ListViewItem

    Dim SaveLast As String = ""
    ''' <summary>
    ''' A VB Collection is indexed from 1.
    ''' </summary>
    Private PayItems As New Collection()

End Class
End Namespace
