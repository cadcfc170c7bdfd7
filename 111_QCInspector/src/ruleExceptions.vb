''' <summary>
''' Plain data holder for a named rule, with its level, color, weight and linestyle values stored as
''' strings.
''' </summary>
Public Class ruleExceptions

    Public name As String
    Public description As String
    Public level As String
    Public color As String
    Public weight As String
    Public linestyle As String
    Public actuallevel As String

End Class
