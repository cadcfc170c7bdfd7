Option Strict Off
Option Explicit On

Namespace EntityManager
''' <summary>
''' Holds one group code entry as four string properties, each backed by a private field with a
''' default. A new instance therefore describes a "Roadway" group with code "0200" from source
''' "Default" and an empty match string. Only the Code setter changes what it is given.
''' </summary>
Public Class GroupCodeItem


    Public Sub New()
    End Sub
    Private _Name As String = "Roadway"
    ''' <summary>
    ''' The default is already four characters wide, the same width the Code setter pads shorter
    ''' values to.
    ''' </summary>
    Private _Code As String = "0200"
    Private _Source As String = "Default"
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so Matches returns a string even when it was
    ''' never set.
    ''' </summary>
    Private _Matches As String = ""

    Public Property Name() As String
        Get
            Name = _Name
        End Get
        Set(ByVal value As String)
            ' Stored as given, with no trimming or validation.
            _Name = value
        End Set
    End Property

    Public Property Code() As String
        Get
            Code = _Code
        End Get
        Set(ByVal value As String)
            ' Codes shorter than four characters are left-padded with zeros, so "7" becomes "0007"
            ' and "42" becomes "0042". An empty value resets to "0200", and longer values are kept
            ' as given.
            Select Case value.Length
                Case 0
                    _Code = "0200"
                Case 1
                    _Code = "000" & value
                Case 2
                    _Code = "00" & value
                Case 3
                    _Code = "0" & value
                Case Else
                    _Code = value
            End Select
        End Set
    End Property

    Public Property Source() As String
        Get
            Source = _Source
        End Get
        Set(ByVal value As String)
            _Source = value
        End Set
    End Property

    Public Property Matches() As String
        Get
            Matches = _Matches
        End Get
        Set(ByVal value As String)
            _Matches = value
        End Set
    End Property

End Class
End Namespace
