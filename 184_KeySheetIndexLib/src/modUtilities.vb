''' <summary>
''' Reads only a string's first letter, ignoring case: T or Y gives True, and anything else gives
''' False.
''' </summary>
Public Module modUtilities
Public Function IsTrue(ByVal state As String)
    Select Case state.Substring(0, 1).ToUpper
        Case "T", "Y"
            Return True
        Case "F", "N"
            Return False
    End Select
    Return False
End Function
End Module
