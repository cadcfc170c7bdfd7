''' <summary>
''' Shows the model, element and symbology of the entity an exception is made for, and asks for
''' the exception's name and description. OK returns DialogResult.OK.
''' </summary>
Public Class frmException
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The caller fills these six value labels before showing the form and reads the two text boxes
    ''' after OK.
    ''' </summary>
    Friend WithEvents lblModel As System.Windows.Forms.Label
    Friend WithEvents lblElement As System.Windows.Forms.Label
    Friend WithEvents lblLevel As System.Windows.Forms.Label
    Friend WithEvents lblColor As System.Windows.Forms.Label
    Friend WithEvents lblWeight As System.Windows.Forms.Label
    Friend WithEvents lblLineStyle As System.Windows.Forms.Label
    Friend WithEvents txtExceptionName As System.Windows.Forms.TextBox
    Friend WithEvents txtExceptionDescription As System.Windows.Forms.TextBox
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button

    ''' <summary>
    ''' Lays the form out on a grid of 26-pixel rows, where row i sits at y = 12 + i * 26. Captions
    ''' go in column x = 12 and values or inputs in column x = 120. For example, row 6 is at y = 168
    ''' and the buttons on row 8 are at y = 220.
    ''' </summary>
    Public Sub New()
        Me.SuspendLayout()
        ' The caption order must match the row numbers passed to ValueLabel and used by the text
        ' boxes. Reordering this array would put captions beside the wrong values.
        Dim captions() As String = {"Model:", "Element:", "Level:", "Color:", "Weight:", "Line Style:", "Exception Name:", "Description:"}
        For i As Integer = 0 To captions.Length - 1
            Dim caption As New System.Windows.Forms.Label With {.Text = captions(i), .Location = New System.Drawing.Point(12, 12 + i * 26), .AutoSize = True}
            Me.Controls.Add(caption)
        Next
        ' ValueLabel adds each label to Controls itself. That is why these labels are not in the
        ' AddRange call below.
        lblModel = ValueLabel("lblModel", 0)
        lblElement = ValueLabel("lblElement", 1)
        lblLevel = ValueLabel("lblLevel", 2)
        lblColor = ValueLabel("lblColor", 3)
        lblWeight = ValueLabel("lblWeight", 4)
        lblLineStyle = ValueLabel("lblLineStyle", 5)
        txtExceptionName = New System.Windows.Forms.TextBox With {.Name = "txtExceptionName", .Location = New System.Drawing.Point(120, 12 + 6 * 26), .Size = New System.Drawing.Size(300, 20)}
        txtExceptionDescription = New System.Windows.Forms.TextBox With {.Name = "txtExceptionDescription", .Location = New System.Drawing.Point(120, 12 + 7 * 26), .Size = New System.Drawing.Size(300, 20)}
        OK_Button = New System.Windows.Forms.Button With {.Name = "OK_Button", .Text = "OK", .Location = New System.Drawing.Point(264, 12 + 8 * 26)}
        ' Cancel carries DialogResult.Cancel, so it closes a modal dialog without its handler. OK
        ' has no DialogResult, so its click handler must set one.
        Cancel_Button = New System.Windows.Forms.Button With {.Name = "Cancel_Button", .Text = "Cancel", .Location = New System.Drawing.Point(345, 12 + 8 * 26), .DialogResult = System.Windows.Forms.DialogResult.Cancel}
        Me.Controls.AddRange(New System.Windows.Forms.Control() {txtExceptionName, txtExceptionDescription, OK_Button, Cancel_Button})
        Me.AcceptButton = OK_Button
        Me.CancelButton = Cancel_Button
        ' Height is 12 + 9 * 26 + 6 = 252. This leaves room below the button row that starts at y
        ' = 220.
        Me.ClientSize = New System.Drawing.Size(432, 12 + 9 * 26 + 6)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Create Exception"
        Me.Name = "frmException"
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Creates an auto-sized label in the value column of the given row and adds it to the form. It
    ''' returns the label so the constructor can store it in its WithEvents field.
    ''' </summary>
    Private Function ValueLabel(ByVal name As String, ByVal row As Integer) As System.Windows.Forms.Label
        Dim lbl As New System.Windows.Forms.Label With {.Name = name, .Location = New System.Drawing.Point(120, 12 + row * 26), .AutoSize = True}
        Me.Controls.Add(lbl)
        Return lbl
    End Function

    ''' <summary>
    ''' Sets DialogResult.OK before closing so the caller's ShowDialog sees OK and then reads the
    ''' name and description boxes.
    ''' </summary>
    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
