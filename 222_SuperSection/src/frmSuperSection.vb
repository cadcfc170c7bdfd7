' Declares the state and controls of a Windows Forms dialog. Its fields hold Double working
' values, objects of two data types, three strings, and text boxes and labels named for flange,
' web and beam-spacing values. Because it is a partial class, its members share one type with the
' other parts of frmSuperSection.
Imports System.Collections.Generic
Imports System.Security.Cryptography

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmSuperSection
    Inherits System.Windows.Forms.Form

#Region "Global Variables"

    ''' <summary>
    ''' Double fields start at zero until assigned. As form-level fields, their values outlast any
    ''' single method call.
    ''' </summary>
    Private tmpLeftCoping As Double
    Private tmpRightCoping As Double
    Private beamToBeamWidth As Double
    Private copingToCopingDistance As Double

    ''' <summary>
    ''' Friend lets code anywhere in the same assembly read and replace these references. They start
    ''' as Nothing, so they must be assigned before any member is used.
    ''' </summary>
    Friend ssData As SuperSectionData
    Friend ssSettings As SuperSectionSettings
    ''' <summary>
    ''' This is a second reference of the same type as ssData. Setting it to ssData would share one
    ''' object, so a separate snapshot needs its own instance.
    ''' </summary>
    Friend originalData As SuperSectionData
    Friend originalDataHash As String
    Friend newDataHash As String

    Private appPath As String
#End Region

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods in this class handle these controls' events through Handles clauses.
    ''' Assigning a new control to a field moves those handlers to it.
    ''' </summary>
    Friend WithEvents txtUniformDeckSlope As System.Windows.Forms.TextBox
    Friend WithEvents txtBottomFlangeThickness As System.Windows.Forms.TextBox
    Friend WithEvents lblBottomFlangeThickness As System.Windows.Forms.Label
    Friend WithEvents txtBottomFlangeWidth As System.Windows.Forms.TextBox
    Friend WithEvents lblBottomFlangeWidth As System.Windows.Forms.Label
    Friend WithEvents txtWebThickness As System.Windows.Forms.TextBox
    Friend WithEvents lblWebThickness As System.Windows.Forms.Label
    Friend WithEvents txtWebHeight As System.Windows.Forms.TextBox
    Friend WithEvents lblWebHeight As System.Windows.Forms.Label
    Friend WithEvents txtTopFlangeThickness As System.Windows.Forms.TextBox
    Friend WithEvents lblTopFlangeThickness As System.Windows.Forms.Label
    Friend WithEvents txtTopFlangeWidth As System.Windows.Forms.TextBox
    Friend WithEvents lblTopFlangeWidth As System.Windows.Forms.Label
    Friend WithEvents gbBeamSpacing As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' There are fifteen beam-spacing boxes, numbered 1 to 15 with no gaps, but they are declared
    ''' out of order. Declaration order means nothing, so code must reach each box by its name.
    ''' </summary>
    Friend WithEvents txtBeamSpace15 As System.Windows.Forms.TextBox
    Friend WithEvents txtBeamSpace1 As System.Windows.Forms.TextBox
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents txtBeamSpace7 As System.Windows.Forms.TextBox
    Friend WithEvents txtBeamSpace6 As System.Windows.Forms.TextBox
    Friend WithEvents txtBeamSpace14 As System.Windows.Forms.TextBox
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents txtBeamSpace8 As System.Windows.Forms.TextBox
    Friend WithEvents txtBeamSpace5 As System.Windows.Forms.TextBox
    Friend WithEvents txtBeamSpace13 As System.Windows.Forms.TextBox
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents txtBeamSpace9 As System.Windows.Forms.TextBox
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents txtBeamSpace4 As System.Windows.Forms.TextBox
    Friend WithEvents txtBeamSpace12 As System.Windows.Forms.TextBox
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents txtBeamSpace10 As System.Windows.Forms.TextBox
    Friend WithEvents txtBeamSpace2 As System.Windows.Forms.TextBox
    Friend WithEvents txtBeamSpace3 As System.Windows.Forms.TextBox
    Friend WithEvents txtBeamSpace11 As System.Windows.Forms.TextBox

End Class
