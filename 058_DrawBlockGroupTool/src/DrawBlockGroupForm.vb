' Designer half of a Windows Forms dialog used inside AutoCAD Civil 3D. It releases designer
' components on disposal and declares the event-bound controls for block scales, alignment choice,
' grouping and pattern loading or saving. It also holds per-form state for three block positions
' and Shared values that outlive any single form instance.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Civil.DatabaseServices

Imports DrawBlockGroupTool.DataObject

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class DrawBlockGroupForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes the base Form disposal run even if disposing the component container
        ' throws, so the window handle is still released.
        Try
            ' The container is disposed only on an explicit Dispose call, when disposing is True,
            ' because during finalization other managed objects may already be collected; it stays
            ' Nothing if the designer added no components.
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
    ''' WithEvents lets methods of this class attach to these controls' events with Handles clauses,
    ''' and assigning a new control to a field moves those handlers to it.
    ''' </summary>
    Friend WithEvents GroupBoxSpacingAndAngle As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBoxJustification As System.Windows.Forms.GroupBox
    Friend WithEvents LabelSpacing As System.Windows.Forms.Label
    Friend WithEvents ButtonInformation As System.Windows.Forms.Button
    Friend WithEvents DropDownDownstreamBlockScale As System.Windows.Forms.ComboBox
    Friend WithEvents DropDownCenterBlockScale As System.Windows.Forms.ComboBox
    Friend WithEvents DropDownUpstreamBlockScale As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents CheckBoxGroupingEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTipUpStreamBlock As System.Windows.Forms.ToolTip
    Friend WithEvents ToolTipCenterBlock As System.Windows.Forms.ToolTip
    Friend WithEvents ToolTipDownStreamBlock As System.Windows.Forms.ToolTip
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LabelAssociateAlignment As System.Windows.Forms.Label
    Friend WithEvents ButtonRefreshAlignments As System.Windows.Forms.Button
    Friend WithEvents ComboBoxAssociateAlignment As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents btnSavePattern As System.Windows.Forms.Button
    Friend WithEvents btnLoadPattern As System.Windows.Forms.Button
    Friend WithEvents CheckBoxEnablePickStyle As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' Each of the three positions keeps its own Block reference, which is Nothing until assigned.
    ''' </summary>
    Dim UpstreamSelectedBlock As Block
    Dim CenterSelectedBlock As Block
    Dim DownstreamSelectedBlock As Block
    Dim ent As Autodesk.AutoCAD.DatabaseServices.Entity
    Dim pointOnCurve As Point3d
    Dim lastCursorPoint As Point3d
    Dim defaultTextBoxForeColor As System.Drawing.Color
    Dim defaultTextBoxBackColor As System.Drawing.Color

    Dim AllBlocksCollection As Blocks

    Dim selAlignment As Alignment

    ''' <summary>
    ''' Shared fields belong to the type rather than to one form, so their values persist after the
    ''' dialog closes and are visible to every instance.
    ''' </summary>
    Public Shared ExternalCollection As New ObjectIdCollection
    Public Shared CurveEntity As Autodesk.AutoCAD.DatabaseServices.Curve = Nothing
    Public Shared SelectedEntityText As String = String.Empty
    Public Shared CreateXData As Boolean = True
End Class
