Imports Autodesk.AutoCAD.DatabaseServices
Imports TalvoVio

''' <summary>
''' The members the controls reach through the module's shared settings: the window's shared
''' settings, histories, clean-up and preview list, and the welcome box of the entry command.
''' </summary>
Partial Public Class AppSettings

    ''' <summary>The settings the tool shares: the window's, loaded on first use.</summary>
    Public Shared Function Instance() As AppSettings
        If PavementMarkingWindow.settings Is Nothing Then
            PavementMarkingWindow.initSettings()
        End If
        Return PavementMarkingWindow.settings
    End Function

    Public Shared ReadOnly Property settings As AppSettings
        Get
            Return Instance()
        End Get
    End Property

    Public Shared ReadOnly Property ExternalCollection As ObjectIdCollection
        Get
            Return PavementMarkingWindow.ExternalCollection
        End Get
    End Property

    Public Shared Sub AddPavementMarkingHistory(histType As HistoryType, pm As PavementMarking)
        PavementMarkingWindow.AddPavementMarkingHistory(histType, pm)
    End Sub

    Public Shared Sub CleanUpDoc()
        PavementMarkingWindow.CleanUpDoc()
    End Sub

    ''' <summary>
    ''' The welcome and usage box a command shows: the tool's icon, its title and the text, closed
    ''' with OK.
    ''' </summary>
    Public Class DevComments
        Public Shared Sub Usage(icon As System.IO.Stream, title As String, text As String, name As String)
            Using box As New System.Windows.Forms.Form
                box.Name = name
                box.Text = title
                box.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
                box.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
                box.MinimizeBox = False
                box.MaximizeBox = False
                box.ClientSize = New System.Drawing.Size(400, 140)
                Dim picture As New System.Windows.Forms.PictureBox With {.Name = "pictureIcon", .Location = New System.Drawing.Point(12, 12), .Size = New System.Drawing.Size(64, 64), .SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom}
                If icon IsNot Nothing Then picture.Image = System.Drawing.Image.FromStream(icon)
                Dim label As New System.Windows.Forms.Label With {.Name = "labelText", .Text = text, .Location = New System.Drawing.Point(88, 12), .Size = New System.Drawing.Size(300, 80)}
                Dim ok As New System.Windows.Forms.Button With {.Name = "buttonOK", .Text = "OK", .DialogResult = System.Windows.Forms.DialogResult.OK, .Location = New System.Drawing.Point(313, 105)}
                box.Controls.AddRange(New System.Windows.Forms.Control() {picture, label, ok})
                box.AcceptButton = ok
                box.ShowDialog()
            End Using
        End Sub
    End Class

End Class
