' Keeps DisplayStyle objects in a Hashtable keyed by each style's name, with one entry per name.
' Adding replaces any entry with the same name, and lookups report success through a Boolean while
' passing the style back through a ByRef argument.
Option Compare Text
Option Strict On
Option Explicit On

Imports sys = System

Public Class DisplayStyleManager

    ''' <summary>
    ''' Option Compare Text does not affect Hashtable keys, so name matching stays case-sensitive.
    ''' </summary>
    Private _styles As Hashtable

    Sub New()
        _styles = New Hashtable
    End Sub

    Public Sub AddReplaceDisplayStyle(ByVal style As DisplayStyle)
        ' Removing first avoids the exception Hashtable.Add throws on a duplicate key.
        If _styles.ContainsKey(style.StyleName) Then
            _styles.Remove(style.StyleName)
        End If
        _styles.Add(style.StyleName, style)
    End Sub

    ''' <summary>
    ''' For an absent or Nothing key, sets the out value to Nothing and returns False instead of
    ''' throwing.
    ''' </summary>
    Public Function GetDisplayStyle(<Runtime.InteropServices.Out()> ByRef oDisplayStyle As DisplayStyle, ByVal objKey As Object) As Boolean
        If Not (objKey Is Nothing) Then
            If _styles.ContainsKey(objKey) = True Then
                oDisplayStyle = CType(_styles(objKey), DisplayStyle)
                Return True
            Else
                oDisplayStyle = Nothing
                Return False
            End If
        End If
        oDisplayStyle = Nothing
        Return False
    End Function

    Public Sub RemoveStyle(ByVal style As DisplayStyle)
        _styles.Remove(style.StyleName)
    End Sub

    Public ReadOnly Property Styles() As Hashtable
        Get
            Return _styles
        End Get
    End Property

End Class
