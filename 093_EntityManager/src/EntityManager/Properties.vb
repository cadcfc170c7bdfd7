' Builds the tab-separated, multi-line text that describes one entity's pay item. EntityAttributes
' supplies the pay item, description, category path and alignment, and the caller sets name,
' handle, area, length and layer. Two ResultBuffers supply the entity's extra pay item ids and
' their per-unit parameters. ToString walks the pay item buffer and, for each id found in
' slAECPayitems, calls getParameterData to pull the matching quantities from the parameter buffer,
' so both buffers must be set before ToString runs. Option Compare Text makes every = and <>
' string test in this file case-insensitive.
Option Compare Text

Imports Autodesk.Civil
Imports Autodesk.Civil.Settings
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Namespace EntityManager
Public Class Properties
    ''' <summary>
    ''' The parameterless constructor keeps this fresh instance; the other constructor replaces it
    ''' with the caller's.
    ''' </summary>
    Private _ea As New EntityAttributes
    Private _resultBufferQTOPayitem As ResultBuffer
    Private _resultBufferQTOParameters As ResultBuffer


    Sub New()

    End Sub

    Sub New(ByVal ea As EntityAttributes)
        _ea = ea
    End Sub

    ''' <summary>
    ''' Write-only; its only reader is ToString, which enumerates it.
    ''' </summary>
    Public WriteOnly Property ResultBufferQTOPayitem As ResultBuffer
        Set(value As ResultBuffer)
            _resultBufferQTOPayitem = value
        End Set
    End Property

    Public Property ResultBufferQTOParameters As ResultBuffer
        Get
            Return _resultBufferQTOParameters
        End Get
        Set(value As ResultBuffer)
            _resultBufferQTOParameters = value
        End Set
    End Property

    Public ReadOnly Property PayItem() As String
        Get
            Return _ea.PayItem
        End Get
    End Property

    Public ReadOnly Property Description() As String
        Get
            Return _ea.Description
        End Get
    End Property

    ''' <summary>
    ''' Returns the last backslash-separated segment: A\B\C gives C, a path with no backslash gives
    ''' the whole path, and a trailing backslash gives an empty string, so ToString omits the
    ''' Category line.
    ''' </summary>
    Public ReadOnly Property Category() As String
        Get
            If _ea.CategoryPath <> "" Then
                Dim t() As String = _ea.CategoryPath.Split("\"c)
                Return t(t.Count - 1)
            Else
                Return ""
            End If
        End Get
    End Property

    Public ReadOnly Property AlignmentName() As String
        Get
            Return _ea.AlignmentName
        End Get
    End Property

    Private _name As String
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(value As String)
            _name = value
        End Set
    End Property

    Private _handle As String
    Public Property Handle() As String
        Get
            Return _handle
        End Get
        Set(value As String)
            _handle = value
        End Set
    End Property


    Private _area As String
    Public Property Area() As String
        Get
            Return _area
        End Get
        Set(value As String)
            _area = value
        End Set
    End Property

    Private _length As String
    Public Property Length() As String
        Get
            Return _length
        End Get
        Set(value As String)
            _length = value
        End Set
    End Property

    Private _layer As String
    Public Property Layer() As String
        Get
            Return _layer
        End Get
        Set(value As String)
            _layer = value
        End Set
    End Property


    ''' <summary>
    ''' Returns an empty string when PayItem is empty. Otherwise each optional line is added only
    ''' when its value is non-empty. Any exception is logged and the text built so far is returned.
    ''' </summary>
    Public Overrides Function ToString() As String

        Dim s As String = ""
        Dim r As Double
        Try
            If PayItem <> "" Then
                s &= "Pay Item" & ControlChars.Tab & Description & " (" & PayItem & ")"
                If Category <> "" Then
                    s &= vbLf & "Category" & ControlChars.Tab & Category
                End If
                If AlignmentName <> "" Then
                    s &= vbLf & "Align" & ControlChars.Tab & AlignmentName
                End If
                If Layer <> "" Then
                    s &= vbLf & "Layer" & ControlChars.Tab & Layer
                End If
                If Name <> "" Then
                    s &= vbLf & "Name" & ControlChars.Tab & Name
                End If
                If Handle <> "" Then
                    s &= vbLf & "Handle" & ControlChars.Tab & Handle
                End If
                ' Val reads the leading number, so a non-numeric or zero area adds no line. In a
                ' feet drawing whose readout is square yards, 180 is divided by 9 and precision 2
                ' prints 20.00.
                If Area <> "" AndAlso Val(Area) > 0 Then
                    r = CDbl(Val(Area))
                    Dim numberFormat As String
                    If ClassLabelSettings.DrawingUnits = DrawingUnitType.Feet Then
                        If LabelSettings.Readout = AreaUnitType.SquareYards Then
                            r = r / 9
                        End If
                        numberFormat = "F" & LabelSettings.Precision.ToString
                        s &= vbLf & "Area" & ControlChars.Tab & r.ToString(numberFormat) & " " & ClassLabelSettings.Units(LabelSettings.Readout)
                    Else
                        numberFormat = "F" & LabelSettings.Precision.ToString
                        s &= vbLf & "Area" & ControlChars.Tab & r.ToString(numberFormat) & " " & ClassLabelSettings.Units(AreaUnitType.SquareMeters)
                    End If
                End If
                ' Parsed like the area but never converted; only the unit label depends on the
                ' drawing units.
                If Length <> "" AndAlso Val(Length) > 0 Then
                    r = CDbl(Val(Length))
                    Dim numberFormat As String
                    If ClassLabelSettings.DrawingUnits = DrawingUnitType.Feet Then
                        numberFormat = "F" & LabelSettings.Precision.ToString
                        s &= vbLf & "Length" & ControlChars.Tab & r.ToString(numberFormat) & " " & ClassLabelSettings.Units(CType(30, AreaUnitType))
                    Else
                        numberFormat = "F" & LabelSettings.Precision.ToString
                        s &= vbLf & "Length" & ControlChars.Tab & r.ToString(numberFormat) & " " & ClassLabelSettings.Units(CType(2, AreaUnitType))
                    End If
                End If

                Dim d As String = ""
                ' Each ASCII string entry in the pay item buffer is taken as a pay item id. The
                ' lines are collected in d and appended only after the loop, so an exception
                ' inside the loop drops all of them.
                For Each t As TypedValue In _resultBufferQTOPayitem
                    If t.TypeCode = DxfCode.ExtendedDataAsciiString Then
                        Dim PayItemId As String = t.Value.ToString
                        If slAECPayitems.Contains(PayItemId) Then
                            Dim p As AECPayItems.PayItem = slAECPayitems(PayItemId)
                            ' The entity's own pay item already heads the text, so only its
                            ' quantities are added, with no second heading.
                            If p.PayItemID.ID = PayItem Then
                                d &= getParameterData(p.PayItemID.ID)
                            Else
                                d &= vbLf & "Pay Item" & ControlChars.Tab & p.PayItemDescription & " (" & p.PayItemID.ID & ")"
                                d &= getParameterData(p.PayItemID.ID)
                            End If
                        Else
                            ' An id missing from slAECPayitems is shown bare, unless it equals the
                            ' entity's own pay item, which is already shown.
                            If PayItemId <> PayItem Then
                                d &= vbLf & "Pay Item" & ControlChars.Tab & PayItemId
                            End If
                        End If
                    End If
                Next
                s &= d
            End If
        Catch ex As Exception
            Main.Log.Debug("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try

        Return s

    End Function

    ''' <summary>
    ''' Reads the parameter buffer in this layout: a pay item id, one entry that is skipped, a unit
    ''' count n, then n pairs of unit symbol and value. For example, with unit LF and pairs LF 12.5
    ''' and QF 1.5, it returns a newline, LF, a tab and 12.5, then a newline, Factor, a tab and 1.5.
    ''' </summary>
    Private Function getParameterData(PayItemId As String) As String

        Dim s As String = ""

        Try
            Dim t As ResultBufferEnumerator = _resultBufferQTOParameters.GetEnumerator()
            While t.MoveNext()
                If t.Current.TypeCode = DxfCode.ExtendedDataAsciiString Then
                    Dim ValPId As String = t.Current.Value.ToString
                    ' Matches any ASCII string entry whose text equals the id, case-insensitively
                    ' under Option Compare Text.
                    If ValPId = PayItemId Then
                        If slAECPayitems.Contains(t.Current.Value.ToString) Then
                            Dim unitsAEC As String = CType(slAECPayitems(t.Current.Value.ToString), AECPayItems.PayItem).UnitOfMeasure.units.ToUpper
                            'Skip the Active Status of the PayItem
                            t.MoveNext()
                            '   Number of Units
                            Dim pnu As Integer = CType(t.Current.Value, Integer)
                            'cycle through units
                            For u As Integer = 1 To pnu
                                t.MoveNext()
                                '   Unit Type (Symbol) 
                                If t.Current.Value.ToString.ToUpper = unitsAEC Then
                                    t.MoveNext()
                                    '   Unit Count
                                    If Val(t.Current.Value.ToString) > 0 Then
                                        s &= vbLf & unitsAEC & ControlChars.Tab
                                        s &= t.Current.Value.ToString
                                    End If
                                ElseIf t.Current.Value.ToString.ToUpper = "QF" Then
                                    t.MoveNext()
                                    '   Factor
                                    If Val(t.Current.Value.ToString.ToUpper) > 1 Then
                                        s &= vbLf & "Factor" & ControlChars.Tab & t.Current.Value.ToString
                                    End If
                                Else
                                    'skip unit of measure
                                    t.MoveNext()
                                End If
                            Next
                        End If
                        ' Stops at the first matching id, whether or not the id was found in
                        ' slAECPayitems, and returns what was gathered.
                        Exit Try
                    End If
                End If
            End While
            t = Nothing
        Catch ex As Exception
            Main.Log.Debug("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try

        Return s

    End Function

End Class
End Namespace
