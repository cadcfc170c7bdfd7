''' <summary>
''' Plain record of six public strings, including weight and color, with no validation.
''' </summary>
Public Class ruleExceptions
    Public name As String
    Public description As String
    Public level As String
    Public color As String
    Public weight As String
    Public linestyle As String
End Class
