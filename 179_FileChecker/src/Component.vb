''' <summary>
''' Splits component text into two codes and a number. Setting sNum keeps the trimmed text after the
''' first "=", or "0" when there is none. Reading it formats Val of that text to four digits, so "X
''' = 12" reads back as "0012". Setting sCode keeps the two characters just before the first "*".
''' When "*" is at position 1 or 2, Mid gets a start below 1 and throws, and the result is "". cCode
''' is stored as given.
''' </summary>
Public Class Component
    Private mvarStrCode As String
    Private mvarcCode As String
    Private mvarsNum As String

    Public Property sNum() As String
        Get
            sNum = Format(Val(mvarsNum), "0000") 'CompNum
        End Get
        Set(ByVal Value As String)
            mvarsNum = getcmpNum(Value)
        End Set
    End Property
    Public Property cCode() As String
        Get
            cCode = mvarcCode
        End Get
        Set(ByVal Value As String)
            mvarcCode = Value
        End Set
    End Property
    Public Property sCode() As String
        Get
            sCode = mvarStrCode
        End Get
        Set(ByVal Value As String)
            mvarStrCode = getStrCode(Value)
        End Set
    End Property
    Private Function getStrCode(ByVal cmpStr As String) As String
        Try
            Dim indx As Integer = InStr(1, cmpStr, "*")
            If indx <> 0 Then
                Return Mid(cmpStr, indx - 2, 2)
            Else
                Return ""
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function
    Private Function getcmpNum(ByVal cmpStr As String) As String
        getcmpNum = 0
        Try
            Dim indx As Integer = InStr(1, cmpStr, "=")
            If indx <> 0 Then
                Return Trim(Mid(cmpStr, indx + 1))
            Else
                Return 0
            End If
        Catch ex As Exception
            Return 0
        End Try
    End Function
End Class
