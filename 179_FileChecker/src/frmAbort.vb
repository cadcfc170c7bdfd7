' Shows a modeless progress dialog with an animated clock, an elapsed-time readout and a caption
' that outside code can change through CaptionText while work runs. The overloaded Show stores
' title, position and caption, and the Load handler then applies them, so these must be set before
' the form first loads. FolderTimer copies CaptionText to the label and refreshes elapsed time.
' The Abort button sets StopProcessing to True, and closing the form stops both timers.
Option Strict Off
Option Explicit On

Partial Public Class frmAbort
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call

    End Sub

    Private MyLocation As Point
    Private MyTitle As String
    Private eTime As TimeSpan

    ''' <summary>
    ''' Taken when the form object is constructed, not when it is shown, so elapsed time includes
    ''' any delay before Show.
    ''' </summary>
    Private sTime As Date = Now()
    Public CaptionText As String = "Processing project files..."

    Public Overloads Sub Show(ByVal x As Integer, ByVal y As Integer, ByVal Title As String, ByVal StartupString As String)

        MyTitle = Title
        CaptionText = StartupString
        MyLocation.X = x
        MyLocation.Y = y

        MyBase.Show()
        ' Lets the form load and paint at once, even if the caller then runs a long loop without
        ' yielding.
        System.Windows.Forms.Application.DoEvents()

    End Sub

    Private Sub ABort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAbort.Click
        StopProcessing = True
        Me.Close()
        MsgBox("Please Note: Reports for these items will be incomplete.", MsgBoxStyle.Information)

    End Sub

    Private Sub frmAbort_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.Text = MyTitle
        Me.Left = MyLocation.X
        Me.Top = MyLocation.Y
        StopProcessing = False
        ClockTimer.Enabled = True
        FolderTimer.Enabled = True
        lblElapsedTime.Text = ""
        lblCaption.Text = CaptionText

        eTime = Today.TimeOfDay
        Try
            eTime = Now.Subtract(sTime)
        Catch
        End Try
        lblElapsedTime.Text = "Elapsed Time: " & eTime.Minutes.ToString("00") & ":" & eTime.Seconds.ToString("00") & "." & eTime.Milliseconds.ToString("000")

    End Sub

    Private Sub frmAbort_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ClockTimer.Enabled = False
        FolderTimer.Enabled = False
    End Sub

    Private Sub ClockTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClockTimer.Tick
        Dim img As Integer
        Static imgIndex As Integer = 0

        imgIndex += 1
        ' Cycles indexes 0 through 11, so the list needs twelve frames; the first tick shows index
        ' 1.
        If (imgIndex > 11) Then imgIndex = 0
        img = imgIndex
        PictureBox1.Image = ImageListClock.Images.Item(img)

    End Sub

    Private Sub FolderTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FolderTimer.Tick
        'Timer event used to update current folder name while
        'processing project during FolderNameChange command

        'Update label with current folder name

        If CaptionText <> "" Then lblCaption.Text = CaptionText

        'Update ElapsedTime

        Try
            eTime = Now.Subtract(sTime)
        Catch
        End Try
        ' Hours are dropped, so a run of 1:01:05 displays as 01:05.000.
        lblElapsedTime.Text = "Elapsed Time: " & eTime.Minutes.ToString("00") & ":" & eTime.Seconds.ToString("00") & "." & eTime.Milliseconds.ToString("000")

    End Sub
End Class
