' Picks an entity's icon from two facts: whether it has any adhoc besides a locked units adhoc,
' and whether its compute method is non-blank.
Imports entityDM
Module moduleDatabase

#Region "Entity Methods"

    Friend Enum ImageIcons
        Category
        [Default] = Category
        UnusedPlaceholder
        Display
        AdhocOnly
        ComputeMethodOnly
        AdhocCompute
    End Enum
#End Region

    Public Function SetIcon(ByVal ea As EntityAttributes) As ImageIcons
        Try
            If ea.Adhocs Is Nothing = False Then
                For Each adhc In ea.Adhocs
                    ' The first such other adhoc decides the result; any error while reading the
                    ' adhocs is swallowed and treated as no adhocs.
                    If isUnitsAdhoc(adhc, ea) = False Then Return SetIcon(True, ea.ComputeMethod)
                Next
            End If
        Catch ex As Exception
        End Try
        Return SetIcon(False, ea.ComputeMethod)
    End Function

    Private Function SetIcon(ByVal adhoc As Boolean, ByVal compute As String) As ImageIcons
        Dim hascompute As Boolean = False
        ' Whitespace-only text counts as no compute method, so adhoc True with compute "  " gives
        ' AdhocOnly.
        If Trim(compute).Length > 0 Then hascompute = True
        If adhoc = True And hascompute = True Then Return ImageIcons.AdhocCompute
        If adhoc = True Then Return ImageIcons.AdhocOnly
        If hascompute = True Then Return ImageIcons.ComputeMethodOnly
        Return ImageIcons.Display
    End Function

    Private Function isUnitsAdhoc(ByVal ah As EntityAttributes.Adhoc, ByVal ea As EntityAttributes) As Boolean
        ' An adhoc counts only when its unquoted name equals the unit, its type is Unit and its
        ' unquoted Locked flag is "1".
        If Unquote(ah.Name) = ea.Unit Then
            If ah.Type = AdhocType.Unit Then
                If Unquote(ah.Locked) = "1" Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function
End Module
