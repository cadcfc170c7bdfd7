' Loads unit definitions into a growable array and answers lookups by unit name. They come from a
' CSV file, or from an embedded resource when no usable file name is given. Read splits each line
' with mySplit into seven fields and assigns them to a UnitDefinition. Setting UnitParameters also
' registers each colon-separated parameter in a list shared by all instances, which Parameters
' exposes. Lookups compare names case-insensitively and return False, Nothing or an empty string
' when nothing matches, so callers must check for those.
Imports System.IO

Namespace EntityManager
Public Class UnitDefinitions
    Private _UnitsDefinitions() As UnitDefinition
    ''' <summary>
    ''' Holds one CSV row; only the UnitParameters setter does more than store its value.
    ''' </summary>
    Public Class UnitDefinition
        Private _UnitName As String
        Private _UnitLabel As String
        Private _UnitParameters As String
        Private _UnitDescription As String
        Private _EvaluationExpression As String
        Private _UnitMeasurement As String
        Private _unitType As String
        Public Property UnitName As String
            Get
                Return _UnitName
            End Get
            Set(value As String)
                _UnitName = value
            End Set
        End Property

        Public Property UnitLabel() As String
            Get
                Return _UnitLabel
            End Get
            Set(value As String)
                _UnitLabel = value
            End Set
        End Property

        Public Property UnitParameters() As String
            Get
                Return _UnitParameters
            End Get
            Set(value As String)
                ' Registers the parameters in the shared list at the moment of assignment;
                ' assigning a new value later does not remove the earlier names.
                AddToParms(value)
                _UnitParameters = value
            End Set
        End Property

        Public Property UnitDescription() As String
            Get
                Return _UnitDescription
            End Get
            Set(value As String)
                _UnitDescription = value
            End Set
        End Property

        Public Property EvaluationExpression() As String
            Get
                Return _EvaluationExpression
            End Get
            Set(value As String)
                _EvaluationExpression = value
            End Set
        End Property

        Public Property UnitMeasurement() As String
            Get
                Return _UnitMeasurement
            End Get
            Set(value As String)
                _UnitMeasurement = value
            End Set
        End Property

        Public Property UnitType() As String
            Get
                Return _unitType
            End Get
            Set(value As String)
                _unitType = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' The array is Nothing until the first Add, and that case counts as 0.
    ''' </summary>
    Public Function Count() As Integer

        If UnitsDefinitions Is Nothing Then
            Count = 0
        Else
            Count = UnitsDefinitions.Count
        End If
    End Function

    ''' <summary>
    ''' Grows the array by one and fills the new last slot. With 3 entries, ReDim to upper bound 3
    ''' gives 4 slots, Count() then returns 4, and the value lands at index 3. With none, one slot
    ''' is made at index 0.
    ''' </summary>
    Public Sub Add(ByVal value As UnitDefinition)

        ReDim Preserve UnitsDefinitions(Count())
        UnitsDefinitions(Count() - 1) = value

    End Sub

    ''' <summary>
    ''' Only this lookup trims both sides, so " area " matches a unit named area. When nothing is
    ''' loaded the array is Nothing, the loop throws, and the exception is logged before False is
    ''' returned.
    ''' </summary>
    Public Function isUnit(ByVal value As String) As Boolean

        Try
            For Each Unit As UnitDefinition In UnitsDefinitions
                If Trim(value).ToUpper() = Trim(Unit.UnitName).ToUpper() Then
                    Return True
                End If
            Next
        Catch ex As Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
        Return False

    End Function

    ''' <summary>
    ''' Returns the first definition whose name matches, without trimming either side. It returns
    ''' Nothing when nothing matches or when the loop throws.
    ''' </summary>
    Public Function getUnitDefinition(ByVal value As String) As UnitDefinition

        Try
            For Each Unit As UnitDefinition In UnitsDefinitions
                If value.ToUpper() = Unit.UnitName.ToUpper() Then
                    Return Unit
                End If
            Next
        Catch ex As Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
        Return Nothing

    End Function

    ''' <summary>
    ''' Builds name=expression from the first match, with the name in upper case: a unit named area
    ''' with expression L*W gives AREA=L*W.
    ''' </summary>
    Public Function getComputeMethod(ByVal value As String) As String

        Try
            For Each Unit As UnitDefinition In UnitsDefinitions
                If value.ToUpper() = Unit.UnitName.ToUpper() Then
                    Return Unit.UnitName.ToUpper() & "=" & Unit.EvaluationExpression
                End If
            Next
        Catch ex As Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
        Return ("")

    End Function

    ''' <summary>
    ''' Fills both fields of p from the first match; when nothing matches, p is left unchanged.
    ''' </summary>
    Public Sub getComputeMethodandDescription(ByRef p As AECPayItems.PayItem, ByVal value As String)

        Try
            For Each Unit As UnitDefinition In UnitsDefinitions
                If value.ToUpper() = Unit.UnitName.ToUpper() Then
                    p.ComputeMethod = Unit.UnitName.ToUpper() & "=" & Unit.EvaluationExpression
                    p.ComputeMethodDescription = Unit.UnitDescription
                    Exit Sub
                End If
            Next
        Catch ex As Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Returns Nothing, not an empty string, when no unit matches.
    ''' </summary>
    Public Function getDescriptionByUnitName(ByVal value As String) As String
        Try
            For Each Unit As UnitDefinition In UnitsDefinitions
                If value.ToUpper() = Unit.UnitName.ToUpper() Then
                    Return Unit.UnitDescription
                End If
            Next
        Catch ex As Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
        Return Nothing
    End Function

    Public Property UnitsDefinitions() As UnitDefinition()
        Get
            Return _UnitsDefinitions
        End Get
        Set(value As UnitDefinition())
            _UnitsDefinitions = value
        End Set
    End Property

    ''' <summary>
    ''' Shared by every instance and not cleared here, so it keeps growing across Read calls.
    ''' Splitting L:W::L drops the empty entry, and the repeated L is skipped. List.Contains
    ''' compares case-sensitively.
    ''' </summary>
    Private Shared _ParmsList As New Generic.List(Of String)
    Private Shared Sub AddToParms(value)
        For Each parm As String In CType(value.Split({":"}, StringSplitOptions.RemoveEmptyEntries), String())
            If Not _ParmsList.Contains(parm) Then
                _ParmsList.Add(parm)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Returns the shared list itself, so every caller sees the same contents.
    ''' </summary>
    Public ReadOnly Property Parameters As Generic.List(Of String)
        Get
            Return _ParmsList
        End Get
    End Property

    ''' <summary>
    ''' A blank or nonexistent filename falls back to the embedded EntityManager.UnitDefinitions.csv
    ''' resource. Definitions are appended to any already held, so calling Read twice keeps both
    ''' sets.
    ''' </summary>
    Public Sub Read(ByVal filename As String)
        Try
            Dim Data() As String
            Dim StrLine As String
            Dim s As StreamReader
            If Trim(filename) <> "" Then
                If New FileInfo(filename).Exists Then
                    s = New StreamReader(filename)
                    Main.Log.Info("Unit definitions read from """ & filename & """.")
                Else
                    ' If the resource stream is Nothing, the StreamReader constructor throws, the
                    ' outer Catch logs it, and nothing is added.
                    s = New StreamReader(System.Reflection.Assembly.GetAssembly(Me.GetType()).GetManifestResourceStream("EntityManager.UnitDefinitions.csv"))
                    Main.Log.Info("Unit definitions read from embedded resource.")
                End If
            Else
                s = New StreamReader(System.Reflection.Assembly.GetAssembly(Me.GetType()).GetManifestResourceStream("EntityManager.UnitDefinitions.csv"))
                Main.Log.Info("Unit definitions read from embedded resource.")
            End If

            Try
                ' Peek is tested before each line is read, so an empty stream adds no
                ' definition. Every line is added, a header line included if present.
                Do Until s.Peek = -1
                    StrLine = s.ReadLine
                    Data = mySplit(StrLine)
                    Dim UD As New UnitDefinition
                    ' On a line with fewer than seven fields, assignment stops at the first
                    ' missing index and the definition is still added with the fields read so far.
                    ' An empty line, for example, yields a definition with only an empty UnitName.
                    Try
                        UD.UnitName = Data(0)
                        UD.UnitLabel = Data(1)
                        UD.UnitParameters = Data(2)
                        UD.UnitDescription = Data(3)
                        UD.EvaluationExpression = Data(4)
                        UD.UnitMeasurement = Data(5)
                        UD.UnitType = Data(6)
                    Catch
                        'skipped line in file
                    End Try
                    Add(UD)
                Loop
            Catch ex As Exception
                Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
            End Try
            ' Reached even when the loop fails, because the inner Catch absorbs errors from the
            ' loop.
            s.Close()
        Catch ex As Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Splits one CSV line on commas but keeps commas inside double quotes. Quoted commas are
    ''' swapped for a null character during the split and swapped back afterwards. All quotes are
    ''' then removed: a,"b,c",d gives a | b,c | d.
    ''' </summary>
    Private Function mySplit(value As String) As String()
        Dim QuoteFlag As Boolean = False
        Dim mString As String = ""
        Try
            ' Quote characters only toggle the flag. They are copied through unchanged and
            ' stripped after the split.
            For Each ch As Char In value
                If ch = ControlChars.Quote Then
                    QuoteFlag = Not QuoteFlag
                ElseIf QuoteFlag AndAlso ch = "," Then
                    ch = ControlChars.NullChar
                End If
                mString &= ch
            Next
            ' Split on a string with no commas returns a single element, so an empty line gives
            ' one empty field.
            Dim vp = Split(mString, ",")
            For vpi = 0 To vp.Count - 1
                vp(vpi) = vp(vpi).Replace(ControlChars.NullChar, ","c).Replace("""", "")
            Next
            Return vp
        Catch ex As Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
        ' Reached only after an exception. Read then fails on Data(0), its inner Catch absorbs
        ' that, and an empty definition is added.
        Return Nothing
    End Function

End Class
End Namespace
