''' <summary>
''' Thrown by FDOTSAUtilities.GetSuperElevation when the alignment gives no cross slope for the segment asked
''' for, or the segment type is not known.
''' </summary>
Public Class SuperElevationEvaluationException
    Inherits System.Exception

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class
