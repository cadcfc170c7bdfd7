' Reads the dash pattern of a pavement marking, a stripe length and a skip length, from a pay item
' and keeps the pay item for display. The pay-item constructor runs ParsePayItem. It first looks
' for "stripe" and "skip" ad hoc attributes. If both lengths are still zero, it falls back to a
' number pair such as 5/10 in the description.
Imports System.Text.RegularExpressions

Public Class PavementMarking
    Private _payitemDisplay As String
    Public Property PayitemDisplay() As String
        Get
            ' Rebuilt from the stored pay item on every read, as Id and description joined by " -
            ' ", so PavementPayItem must already be set.
            Return _pavementPayItem.Attributes.Id & " - " & _pavementPayItem.Attributes.Description
        End Get
        Set(v As String)
            _payitemDisplay = v
        End Set
    End Property

    Private _pavementPayItem As PayItemDataBase.Payitem
    Public Property PavementPayItem() As PayItemDataBase.Payitem
        Get
            Return _pavementPayItem
        End Get
        Set(v As PayItemDataBase.Payitem)
            _pavementPayItem = v
        End Set
    End Property

    Private _stripeLength As Double
    Public Property StripeLength() As Double
        Get
            Return _stripeLength
        End Get
        Set(v As Double)
            _stripeLength = v
        End Set
    End Property

    Private _skipLength As Double
    Public Property SkipLength() As Double
        Get
            Return _skipLength
        End Get
        Set(v As Double)
            _skipLength = v
        End Set
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal payItem As PayItemDataBase.Payitem)
        ParsePayItem(payItem)
    End Sub

    ''' <summary>
    ''' A description containing "solid" in any case, without "broken", forces both lengths to zero.
    ''' </summary>
    Private Sub ParsePayItem(ByVal payItem As PayItemDataBase.Payitem)
        Me._pavementPayItem = payItem
        'if the description contains "solid" but not "broken" then don't set the stripe and skip length
        If Not payItem.Attributes.Description.ToLower.Contains("solid") OrElse payItem.Attributes.Description.ToLower.Contains("broken") Then
            If Not payItem.Attributes.Adhocs Is Nothing Then
                If payItem.Attributes.Adhocs.Count > 0 Then
                    For Each adhoc As PayItemDataBase.Adhoc In payItem.Attributes.Adhocs
                        ' Double quotes are stripped from names and values, and names are compared
                        ' case-insensitively. An adhoc named "Stripe" in quotes with a quoted
                        ' value of 10 therefore gives 10. A later adhoc with the same name
                        ' overwrites an earlier one, and a non-numeric value makes CDbl throw.
                        If adhoc.Name.Replace("""", "").ToLower = "stripe" Then
                            Me._stripeLength = CDbl(adhoc.Value.Replace("""", ""))

                        ElseIf adhoc.Name.Replace("""", "").ToLower = "skip" Then
                            Me._skipLength = CDbl(adhoc.Value.Replace("""", ""))
                        End If

                    Next
                End If
            End If
            ' The description is searched only when neither adhoc gave a non-zero length; one
            ' non-zero adhoc is enough to skip it.
            If Me._stripeLength = 0 And Me._skipLength = 0 Then 'no adhocs
                Dim source As String = payItem.Attributes.Description '"Thermoplastic, Skip or Dash, Type D, Broken or Solid, 5/10, White"
                ' Matches one to three digits, a slash, then one to three digits, bounded by word
                ' edges, and only the first match is used. So "5/10" gives stripe 5 and skip 10,
                ' while "1234/5" does not match there.
                Dim pattern As String = "\b(?<stripe>\d{1,3})\/(?<skip>\d{1,3})\b"
                Dim rgx As New Regex(pattern)
                Dim m As Match = rgx.Match(source)
                If m.Success Then
                    If m.Groups.Count > 1 Then
                        Me._stripeLength = CDbl(m.Groups("stripe").Value)
                        Me._skipLength = CDbl(m.Groups("skip").Value)
                    End If
                End If
            End If
        Else
            Me._stripeLength = 0
            Me._skipLength = 0
        End If
    End Sub

End Class
