' Bundles a named drawing style (color, integer line weight and dash pattern) that is set through
' one of the constructors or through the properties. The weight starts at 1 and the dash at solid,
' so the parameterless constructor leaves only the name and color unset.
Option Explicit On

Imports System.Drawing.Drawing2D

Public Class DisplayStyle

    Private _color As Color
    ''' <summary>
    ''' Used as the lookup key by DisplayStyleManager, so renaming a style after storing it leaves
    ''' it filed under the old name.
    ''' </summary>
    Private _styleName As String
    Private _lineWeight As Integer = 1
    Private _penDashStyle As DashStyle = DashStyle.Solid

    Sub New()

    End Sub

    Sub New(ByVal name As String, ByVal color As Color, ByVal weight As Integer, ByVal dash As DashStyle)
        _styleName = name
        _color = color
        _lineWeight = weight
        _penDashStyle = dash
    End Sub

    ''' <summary>
    ''' Same as the four-argument form, with the dash fixed to solid.
    ''' </summary>
    Sub New(ByVal name As String, ByVal color As Color, ByVal weight As Integer)
        _styleName = name
        _color = color
        _lineWeight = weight
        _penDashStyle = DashStyle.Solid
    End Sub

    Public Property StyleColor() As Color
        Get
            Return _color
        End Get
        Set(ByVal value As Color)
            _color = value
        End Set
    End Property

    Public Property StyleName() As String
        Get
            Return _styleName
        End Get
        Set(ByVal value As String)
            _styleName = value
        End Set
    End Property

    Public Property StyleWeight() As Integer
        Get
            Return _lineWeight
        End Get
        Set(ByVal value As Integer)
            _lineWeight = value
        End Set
    End Property

    Public Property PenDashStyle() As DashStyle
        Get
            Return _penDashStyle
        End Get
        Set(ByVal value As DashStyle)
            _penDashStyle = value
        End Set
    End Property

End Class
