' Plain data holder for an ad hoc pay item: a pay item id with its units, value and remarks as
' strings, plus an optional EntityAttributes.Adhoc, all set at once by the second constructor.
Namespace EntityManager
Public Class NestAdhocPayitem
    Sub New()

    End Sub

    Sub New(ByVal pid As String, ByVal units As String, ByVal value As String, ByVal remarks As String, Optional ByVal adhoc As EntityAttributes.Adhoc = Nothing)
        Me.Pid = pid
        Me.Units = units
        Me.Value = value
        Me.Remarks = remarks
        Me.Adhoc = adhoc
    End Sub

    Public Property Pid() As String
    Public Property Units() As String
    Public Property Value() As String
    Public Property Remarks() As String
    Public Property Adhoc() As EntityAttributes.Adhoc
End Class
End Namespace
