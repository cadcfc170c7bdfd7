' The form's window lifetime and its fields are declared here. Dispose frees the component
' container before base cleanup. Friend WithEvents fields hold the controls: group boxes, three
' scale drop-downs, tooltips, a menu, alignment pickers and pattern buttons. Shared fields hold
' the curve, selection text, object ids and the XData flag at class level. Instance fields track
' the block slots, the picked entity, cursor points, the alignment and the default text colors.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports CivilApp = Autodesk.Civil.ApplicationServices.CivilApplication
Imports DrawBlockGroupToolCore.DataObject

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class DrawBlockGroupForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally makes sure the base class still disposes even if disposing the components
        ' throws.
        Try
            ' When disposing is False, the managed components are left alone and only the base
            ' cleanup runs.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets handler methods attach to these controls through Handles clauses.
    ''' </summary>
    Friend WithEvents LabelEntitySelected As System.Windows.Forms.Label
    Friend WithEvents GroupBoxSelectEntity As GroupBox
    Friend WithEvents GroupBoxBlockPlacementRange As GroupBox
    Friend WithEvents GroupBoxSpacingAndAngle As GroupBox
    Friend WithEvents GroupBoxJustification As GroupBox
    Friend WithEvents LabelSpacing As System.Windows.Forms.Label
    Friend WithEvents ButtonInformation As Button
    ''' <summary>
    ''' There is one scale drop-down per slot, matching the upstream, center and downstream
    ''' collections below.
    ''' </summary>
    Friend WithEvents DropDownDownstreamBlockScale As ComboBox
    Friend WithEvents DropDownCenterBlockScale As ComboBox
    Friend WithEvents DropDownUpstreamBlockScale As ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents HelpProvider1 As HelpProvider
    Friend WithEvents CheckBoxGroupingEnabled As CheckBox
    Friend WithEvents ToolTipUpStreamBlock As ToolTip
    Friend WithEvents ToolTipCenterBlock As ToolTip
    Friend WithEvents ToolTipDownStreamBlock As ToolTip
    Friend WithEvents MenuStrip1 As MenuStrip
    Friend WithEvents FileToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents OpenToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SaveToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents LabelAssociateAlignment As System.Windows.Forms.Label
    Friend WithEvents ButtonRefreshAlignments As Button
    Friend WithEvents ComboBoxAssociateAlignment As ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents btnSavePattern As Button
    Friend WithEvents btnLoadPattern As Button
    Friend WithEvents CheckBoxEnablePickStyle As CheckBox

    ''' <summary>
    ''' Shared values belong to the class rather than to one form, so they keep their values across
    ''' every instance of the form.
    ''' </summary>
    Public Shared ExternalCollection As New ObjectIdCollection
    Public Shared CurveEntity As Autodesk.AutoCAD.DatabaseServices.Curve = Nothing
    Public Shared SelectedEntityText As String = String.Empty
    ''' <summary>
    ''' The flag starts as True until some code clears it.
    ''' </summary>
    Public Shared CreateXData As Boolean = True
    ''' <summary>
    ''' Unlike the shared fields, settings is per instance and is Nothing until assigned.
    ''' </summary>
    Public settings As AppSettings
    ''' <summary>
    ''' There is one collection and one selected block per slot: upstream, center and downstream.
    ''' The collections start empty (BlckGrp opens the form without any); the selected blocks are
    ''' Nothing until filled.
    ''' </summary>
    Dim UpstreamBlockCollection As New DataObject.Blocks
    Dim CenterBlockCollection As New DataObject.Blocks
    Dim DownstreamBlockCollection As New DataObject.Blocks
    Dim UpstreamSelectedBlock As DataObject.Block
    Dim CenterSelectedBlock As DataObject.Block
    Dim DownstreamSelectedBlock As DataObject.Block
    Private ent As Autodesk.AutoCAD.DatabaseServices.Entity
    ''' <summary>
    ''' Point3d is a structure, so both points start at the origin rather than Nothing.
    ''' </summary>
    Private pointOnCurve As Point3d
    Private lastCursorPoint As Point3d
    Private defaultTextBoxForeColor As System.Drawing.Color
    Private defaultTextBoxBackColor As System.Drawing.Color
    ''' <summary>
    ''' AllBlocksCollection is not created with New, so it is Nothing until assigned, unlike the
    ''' three slot collections.
    ''' </summary>
    Private AllBlocksCollection As DataObject.Blocks
    Private selAlignment As Autodesk.Civil.DatabaseServices.Alignment
End Class
