' Declares the MyGroupBox class, which has no members or behavior.
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Button
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ProgressBar
Public Class MyGroupBox


End Class
