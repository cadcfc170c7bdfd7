' The PayitemNormalizeCore name that 093, 131 and 159 call: the same normalisation as NormalizePayItem.
Namespace Global.PayitemNormalizeCore

    Public Class NormalizePayItem

        Public Shared Function Normalize(ByVal PayItemId As String) As String
            Return Global.PayitemNormalize.NormalizePayItem.Normalize(PayItemId)
        End Function

    End Class

End Namespace
