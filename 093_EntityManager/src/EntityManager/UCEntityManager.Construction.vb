' Holds the control's shared and per-instance state, builds its designer controls in the
' constructor, and releases them on disposal.
Imports System.ComponentModel
Imports Autodesk.AutoCAD.GraphicsInterface

Namespace EntityManager
Partial Public Class UCEntityManager
    Inherits System.Windows.Forms.UserControl

    'Required by the Windows Form Designer

    Private Title As String = "Entity Manager"
    Private Initialized As Boolean = False
    Private ListViewProcessing As Boolean = False
    Public CurrentListView As ListView = ListViewPayitems
    ''' <summary>
    ''' VB array bounds are inclusive, so this holds three items, indexes 0 to 2.
    ''' </summary>
    Private selectedLVIs(2) As ListViewItem
    ''' <summary>
    ''' An upper bound of MAXSAVED - 1 gives exactly MAXSAVED slots.
    ''' </summary>
    Public selectedLVIs1(MAXSAVED - 1) As ListViewItem
    Private SaveLast As String = ""
    Private PayItems As New Collection

    ''' <summary>
    ''' Shared, so every instance of the control sees one value.
    ''' </summary>
    Public Shared SearchTextPrompt As String = ""
    Public Shared FilterTextPrompt As String = ""
    Private Shared _img As ImageBGRA32 = Nothing

    Public Sub New()
        InitializeComponent()
    End Sub

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Inside Finally, so base cleanup still runs if disposing the component list throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
End Namespace
