''' <summary>
''' FilePosition records where a text search hit in a file, as 1-based row and column, with a short
''' snippet and, in Records, every hit found in that file. SearchResult pairs a file path with such
''' a position and the text that was searched for. Search creates and fills both, and neither class
''' checks the values it is given.
''' </summary>
Public Class FilePosition
    Private mvarRowPosition As Integer
    Private mvarColumnPosition As Integer
    Private mvarText As String
    Private mvarRecords As Collection

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Search passes (-1, -1) for files kept without a text search. The parameterless constructor
    ''' leaves both at 0, which Search reads as no hit.
    ''' </summary>
    Public Sub New(ByVal row As Integer, ByVal col As Integer)
        mvarRowPosition = row
        mvarColumnPosition = col
    End Sub
    Public Property Row() As Integer
        Get
            Row = mvarRowPosition
        End Get
        Set(ByVal Value As Integer)
            mvarRowPosition = Value
        End Set
    End Property
    Public Property Col() As Integer
        Get
            Col = mvarColumnPosition
        End Get
        Set(ByVal Value As Integer)
            mvarColumnPosition = Value
        End Set
    End Property
    Public Property Text() As String
        Get
            Text = mvarText
        End Get
        Set(ByVal Value As String)
            mvarText = Value
        End Set
    End Property
    ''' <summary>
    ''' Holds one FilePosition per matched line and stays Nothing unless it is set.
    ''' </summary>
    Public Property Records() As Collection
        Get
            Records = mvarRecords
        End Get
        Set(ByVal Value As Collection)
            mvarRecords = Value
        End Set
    End Property
End Class

Public Class SearchResult
    Private mvarFileSpec As String
    Private mvarPosition As FilePosition
    Private mvarSearchText As String

    Public Sub New()
    End Sub

    Public Sub New(ByVal fn As String, ByVal fp As FilePosition)
        mvarFileSpec = fn
        mvarPosition = fp
    End Sub
    Public Property FileSpec() As String
        Get
            FileSpec = mvarFileSpec
        End Get
        Set(ByVal Value As String)
            mvarFileSpec = Value
        End Set
    End Property
    Public Property Position() As FilePosition
        Get
            Position = mvarPosition
        End Get
        Set(ByVal Value As FilePosition)
            mvarPosition = Value
        End Set
    End Property
    Public Property SearchText() As String
        Get
            SearchText = mvarSearchText
        End Get
        Set(ByVal Value As String)
            mvarSearchText = Value
        End Set
    End Property

End Class
