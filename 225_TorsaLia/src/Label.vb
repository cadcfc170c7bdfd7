''' <summary>
''' A soil label of a boring as the log draws it: the label text and the plot depth range it covers (adjacent labels of
''' the same text merged into one range).
''' </summary>
Public Class Label
    Public minDepth As Double
    Public maxDepth As Double
    Public labelString As String
End Class
