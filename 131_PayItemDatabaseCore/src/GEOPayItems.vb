' Holds a list of pay items that XmlSerializer can read and write. Each pay item has a name that
' is normalized whenever it is set, a description, a compute method, a quantity factor and
' optional ad hoc name/value pairs. Rounding and RoundUp live only in memory. Both the item list
' and the ad hoc list grow by one slot per Add. TranslateComputeMethod turns a formula's leading
' unit code into the string that udefs.getComputeMethod returns, and passes any other text through
' unchanged.
Imports System.Xml.Serialization

Public Class GEOPayItems
    <XmlElement(IsNullable:=False)>
    Public Property Items As PayItem()
    Private Function Count() As Integer
        If Items Is Nothing Then Return 0
        Return Items.Count
    End Function

    Public Sub Add(value As PayItem)
        ' Count still returns the old length here, so the new upper bound equals that length and
        ' adds one slot. On the next line Count is read again and gives the new length, so Count -
        ' 1 is the new last index. From empty: Items(0) gives length 1, and the value goes to
        ' index 0.
        ReDim Preserve Items(Count)
        Items(Count - 1) = value
    End Sub
    Public Class PayItem
        Private _Name As String = ""
        Private _Description As String = ""
        Private _ComputeMethod As String = ""
        Private _Rounding As String = "0.10000"
        Private _RoundUp As Boolean = False
        Private _QuantityFactor As String = "1.00000"

        <XmlAttribute("Name")>
        Public Property Name As String
            Get
                Return _Name
            End Get
            Set(value As String)
                ' XmlSerializer assigns through this setter, so names read from XML are normalized
                ' as well as names set in code.
                _Name = PayitemNormalizeCore.NormalizePayItem.Normalize(value)
            End Set
        End Property
        Public Property Description As String
            Get
                Return _Description
            End Get
            Set(value As String)
                _Description = value
            End Set
        End Property
        Public Property ComputeMethod As String
            Get
                Return _ComputeMethod
            End Get
            Set(value As String)
                _ComputeMethod = value
            End Set
        End Property
        Public Property QuantityFactor As String
            Get
                Return _QuantityFactor
            End Get
            Set(value As String)
                _QuantityFactor = value
            End Set
        End Property
        ''' <summary>
        ''' XmlIgnore keeps Rounding and RoundUp out of the XML. After a round trip they hold their
        ''' defaults, "0.10000" and False.
        ''' </summary>
        <XmlIgnore>
        Public Property Rounding As String
            Get
                Return _Rounding
            End Get
            Set(value As String)
                _Rounding = value
            End Set
        End Property
        <XmlIgnore>
        Public Property RoundUp As Boolean
            Get
                Return _RoundUp
            End Get
            Set(value As Boolean)
                _RoundUp = value
            End Set
        End Property

        ''' <summary>
        ''' Because this XmlElement is on an array, each ad hoc pair is written as a repeated Adhoc
        ''' element directly under the pay item, with no wrapper element.
        ''' </summary>
        <XmlElement("Adhoc", IsNullable:=False)>
        Public Property Adhocs As AdhocClass()
        Public ReadOnly Property Key() As String
            Get
                ' Removes spaces and uppercases, so a name of "ab 12" gives the key "AB12".
                Return Name.Replace(" ", "").ToUpper
            End Get
        End Property
        Private Function Count() As Integer
            If Adhocs Is Nothing Then Return 0
            Return Adhocs.Count
        End Function

        Public Sub AddAdhoc(value As AdhocClass)
            ' Uses the same growth step as GEOPayItems.Add: the old length becomes the new upper
            ' bound, and the value goes into the last slot.
            ReDim Preserve Adhocs(Count)
            Adhocs(Count - 1) = value
        End Sub

        Public Class AdhocClass
            Private _name As String
            Private _value As String
            Public Sub New(name As String, value As String)
                Me.Name = name
                Me.Value = value
            End Sub
            ''' <summary>
            ''' XmlSerializer needs this parameterless constructor. It starts both attributes as ""
            ''' rather than Nothing.
            ''' </summary>
            Public Sub New()
                _value = ""
                _name = ""
            End Sub
            <XmlAttribute("Name")>
            Public Property Name As String
                Get
                    Return _name
                End Get
                Set(value As String)
                    _name = value
                End Set
            End Property
            <XmlAttribute("Value")>
            Public Property Value As String
                Get
                    Return _value
                End Get
                Set(value As String)
                    _value = value
                End Set
            End Property
        End Class

    End Class

    ''' <summary>
    ''' Returns "" when formula is Nothing, because the Length call throws and the empty Catch falls
    ''' through to the final Return.
    ''' </summary>
    Public Shared Function TranslateComputeMethod(formula As String) As String
        Dim stopper As Char() = ":=".ToCharArray
        Dim key As String = ""
        Try
            ' A formula exactly two characters long is passed whole, without splitting or
            ' trimming.
            If formula.Length = 2 Then Return udefs.getComputeMethod(formula)
            ' The split stops at the first ':' or '='. For "CY = L*W" the key is "CY ", which
            ' trims to "CY".
            key = formula.Split(stopper)(0).Trim()
            ' The match ignores case, but the key is passed on as typed, so "cy" reaches
            ' getComputeMethod in lower case.
            Select Case key.ToUpper
                Case "CY",
                    "LF",
                    "EA",
                    "CYE",
                    "TN",
                    "LB",
                    "GM"
                    Return udefs.getComputeMethod(key)
                ' LF_INCR is resolved as plain LF.
                Case "LF_INCR"
                    Return udefs.getComputeMethod("LF")
                Case Else
                    If formula.Trim = "" Then Return ""
                    Return formula
            End Select
        Catch ex As Exception
        End Try
        Return ""
    End Function

End Class
