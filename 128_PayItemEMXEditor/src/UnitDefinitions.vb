' Loads unit definitions from comma-separated text, one per line, and answers lookups on them by
' unit name. The constructor reads the CSV embedded in the assembly, and Read can later replace
' the set from a file on disk. Each row's parameter field also feeds a shared list of distinct
' parameter names that is kept across all instances and reads. Lookups compare names
' case-insensitively and give Nothing, an empty string or False when nothing matches or nothing is
' loaded.
Imports System.Linq
Imports System.Xml.Serialization
Imports System.IO
Imports System
Imports System.Reflection
Imports System.ComponentModel

Public Class UnitDefinitions
#Region "Variables"
    Private _UnitsDefinitions As UnitDefinitions.UnitDefinition()
    ''' <summary>
    ''' Shared by every instance and never cleared, so it collects the parameter names of every
    ''' definition ever loaded, each name only once.
    ''' </summary>
    Private Shared _ParmsList As New List(Of String)
#End Region

#Region "Sub-Routines & Functions"
    ''' <summary>
    ''' Passing an empty name makes Read fall back to the embedded resource.
    ''' </summary>
    Sub New()
        Read("")
    End Sub
    Public Function Count() As Integer
        If UnitsDefinitions Is Nothing Then
            Return 0
        Else
            Return UnitsDefinitions.Count
        End If

    End Function
    ''' <summary>
    ''' Count is read before the ReDim. With 4 definitions the array is resized to upper bound 4
    ''' (length 5), Count then returns 5, and value goes into index 4. On an empty set this creates
    ''' a one-element array.
    ''' </summary>
    Public Sub Add(ByVal value As UnitDefinitions.UnitDefinition)
        ReDim Preserve UnitsDefinitions(Count)
        UnitsDefinitions(Count - 1) = value
    End Sub

    ''' <summary>
    ''' Only this lookup trims both sides. A Nothing array makes the loop throw, which is caught and
    ''' gives False.
    ''' </summary>
    Public Function isUnit(ByVal value As String) As Boolean
        Try
            For Each ud_i As UnitDefinitions.UnitDefinition In UnitsDefinitions
                If Trim(value).ToUpper = Trim(ud_i.UnitName).ToUpper Then
                    Return True
                End If
            Next
        Catch ex As Exception

        End Try


        Return False
    End Function

    ''' <summary>
    ''' Compares case-insensitively without trimming and returns the first match.
    ''' </summary>
    Public Function getUnitDefinition(ByVal value As String) As UnitDefinitions.UnitDefinition
        Try
            For Each ud_i As UnitDefinitions.UnitDefinition In UnitsDefinitions
                If value.ToUpper = ud_i.UnitName.ToUpper Then
                    Return ud_i
                End If
            Next
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds the upper-cased name, an equals sign and the expression: name "sy" with expression
    ''' "A*B" gives "SY=A*B". No match gives an empty string.
    ''' </summary>
    Public Function getComputeMethod(ByVal value As String) As String
        Try
            For Each ud_i As UnitDefinitions.UnitDefinition In UnitsDefinitions
                If value.ToUpper = ud_i.UnitName.ToUpper Then
                    Return ud_i.UnitName.ToUpper & "=" & ud_i.EvaluationExpression
                End If
            Next
        Catch ex As Exception
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Sets both fields on p from the first match and stops; with no match, p keeps its values.
    ''' </summary>
    Public Sub getComputeMethodandDescription(ByRef p As AECPayItems.PayItem, ByVal value As String)
        Try
            For Each ud_i As UnitDefinitions.UnitDefinition In UnitsDefinitions
                If value.ToUpper = ud_i.UnitName.ToUpper Then
                    p.ComputeMethod = ud_i.UnitName.ToUpper & "=" & ud_i.EvaluationExpression
                    p.ComputeMethodDescription = ud_i.UnitDescription
                    Exit Sub
                End If
            Next
        Catch ex As Exception
        End Try

    End Sub

    Public Function getDescriptionByUnitName(ByVal value As String) As String
        Try
            For Each ud_i As UnitDefinitions.UnitDefinition In UnitsDefinitions
                If value.ToUpper = ud_i.UnitName.ToUpper Then
                    Return ud_i.UnitDescription
                End If
            Next
        Catch ex As Exception

        End Try

        Return Nothing
    End Function
#End Region

#Region "Properties"

    Public Property UnitsDefinitions() As UnitDefinitions.UnitDefinition()
        Get
            Return _UnitsDefinitions
        End Get
        Set(ByVal u As UnitDefinitions.UnitDefinition())
            _UnitsDefinitions = u
        End Set
    End Property
#End Region

#Region "classes"
    Public Class UnitDefinition
        Private _UnitName As String
        Private _UnitLabel As String
        Private _UnitParameters As String
        Private _UnitDescription As String
        Private _EvaluationExpression As String
        Private _UnitMeasurement As String
        Private _unitType As String

        Public Property UnitName() As String
            Get
                Return _UnitName
            End Get
            Set(ByVal value As String)
                _UnitName = value
            End Set
        End Property

        Public Property UnitLabel() As String
            Get
                Return _UnitLabel
            End Get
            Set(ByVal value As String)
                _UnitLabel = value
            End Set
        End Property
        ''' <summary>
        ''' Setting this also records each colon-separated part in the shared list.
        ''' </summary>
        Public Property UnitParameters() As String
            Get
                Return _UnitParameters
            End Get
            Set(ByVal Value As String)
                AddToParms(Value)
                _UnitParameters = Value
            End Set
        End Property

        Public Property UnitDescription() As String
            Get
                Return _UnitDescription
            End Get
            Set(ByVal value As String)
                _UnitDescription = value
            End Set
        End Property
        Public Property EvaluationExpression() As String
            Get
                Return _EvaluationExpression
            End Get
            Set(ByVal value As String)
                _EvaluationExpression = value
            End Set
        End Property

        Public Property UnitMeasurement() As String
            Get
                Return _UnitMeasurement
            End Get
            Set(ByVal value As String)
                _UnitMeasurement = value
            End Set
        End Property

        Public Property UnitType() As String
            Get
                Return _unitType
            End Get
            Set(ByVal value As String)
                _unitType = value
            End Set
        End Property
    End Class
#End Region


    ''' <summary>
    ''' Splits on colons, drops empty parts and adds parts not already present, comparing
    ''' case-sensitively: "L:W::L" adds L and W.
    ''' </summary>
    Private Shared Sub AddToParms(ByVal value)
        For Each parm As String In CType(value.Split(New String() {":"}, StringSplitOptions.RemoveEmptyEntries), String())
            If Not _ParmsList.Contains(parm) Then _ParmsList.Add(parm)
        Next
    End Sub

    ''' <summary>
    ''' Returns the shared list itself, so changes made through it affect every instance.
    ''' </summary>
    Public ReadOnly Property Parameters() As List(Of String)
        Get
            Return _ParmsList
        End Get
    End Property

    Public Sub Read(ByVal filename As String)

        Try
            Dim Values As String()

            Dim STR As String
            Dim ud As UnitDefinition, sr As StreamReader
            ' A blank or nonexistent path falls back to the CSV resource embedded in the assembly.
            If Trim(filename) <> "" AndAlso (New System.IO.FileInfo(filename).Exists) Then
                sr = New StreamReader(filename)
            Else
                sr = New StreamReader(reflection.Assembly.GetAssembly(Me.GetType()).GetManifestResourceStream("PayItemEMXEditor.UnitDefinitions.csv"))
            End If
            ' Clears the current set so a reread replaces the definitions instead of appending to
            ' them; the shared parameter list is not cleared.
            UnitsDefinitions = Nothing
            Try
                ' Every line becomes a definition, a header row included; an empty file adds
                ' none. A row with fewer than seven fields keeps the fields read before the
                ' missing one, leaves the rest Nothing, and is still added.
                Do While sr.Peek <> -1
                    STR = sr.ReadLine()
                    Values = mySplit(STR)
                    ud = New UnitDefinition
                    ' If mySplit returned Nothing, the first index throws, and the definition is
                    ' added with every field Nothing.
                    Try
                        ud.UnitName = Values(0)
                        ud.UnitLabel = Values(1)
                        ud.UnitParameters = Values(2)
                        ud.UnitDescription = Values(3)
                        ud.EvaluationExpression = Values(4)
                        ud.UnitMeasurement = Values(5)
                        ud.UnitType = Values(6)
                    Catch
                        'unit definition is optional
                    End Try
                    Add(ud)
                Loop
            Catch ex As Exception
                ' Closes the reader before passing the error on, because the normal close below is
                ' skipped.
                sr.Close()
                Throw

            End Try


            sr.Close()


        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Commas inside double quotes become a null character so that Split keeps them in one field,
    ''' then they are turned back and the quotes dropped. a,"b,c",d gives a | b,c | d.
    ''' </summary>
    Private Function mySplit(ByVal value As String) As String()
        ' x is True between an opening and a closing double quote.
        Dim x As Boolean = False
        Dim tmp As String = ""
        Try
            For Each ch As Char In value
                ' A doubled quote toggles twice, and both quotes are removed below, so "a""b"
                ' yields ab.
                If ch = """"c Then
                    x = Not x
                ElseIf x AndAlso ch = "," Then
                    ch = ControlChars.NullChar
                End If : tmp = tmp & ch
            Next
            ' Split keeps empty fields, so a,,b gives three values with the middle one empty.
            Dim Values() As String = Split(tmp, ",")
            For i As Integer = 0 To Values.Count - 1
                Values(i) = Values(i).Replace(ControlChars.NullChar, ","c)
                Values(i) = Values(i).Replace("""", "")
            Next
            Return Values
        Catch ex As Exception

        End Try

        ' A Nothing line makes the loop throw, which is caught here, so the result is Nothing.
        Return Nothing

    End Function

End Class
