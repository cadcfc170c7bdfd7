Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices

''' <summary>
''' The CreateFile window: the user picks a control workbook (ControlFile), a discipline, file group and file from it,
''' a county (FloridaCounties, which gives the coordinate system) and the project folder; Create copies the file's
''' template to the project's default folder under the file's base name and, when the window was made to open what it
''' creates, opens the new drawing with the county's coordinate system.
''' </summary>
Public Class MainWindow
    Inherits Form

    ''' <summary>
    ''' Read only by buttonCreate_Click, and only after the copy has succeeded.
    ''' </summary>
    Private ReadOnly openCreated As Boolean
    Private ReadOnly counties As New FloridaCounties()
    ''' <summary>
    ''' Stays Nothing until the first load, and every load replaces it. SelectedDiscipline assumes
    ''' it is set and that its ControlFileObj is not Nothing.
    ''' </summary>
    Private control As ControlFile

    Friend WithEvents textBoxControlFile As New TextBox With {.Name = "textBoxControlFile"}
    Friend WithEvents buttonBrowse As New Button With {.Name = "buttonBrowse", .Text = "..."}
    Friend WithEvents buttonLoad As New Button With {.Name = "buttonLoad", .Text = "Load"}
    Friend WithEvents comboBoxDiscipline As New ComboBox With {.Name = "comboBoxDiscipline", .DropDownStyle = ComboBoxStyle.DropDownList}
    Friend WithEvents comboBoxFileGroup As New ComboBox With {.Name = "comboBoxFileGroup", .DropDownStyle = ComboBoxStyle.DropDownList}
    Friend WithEvents listBoxFiles As New ListBox With {.Name = "listBoxFiles"}
    Friend WithEvents comboBoxCounty As New ComboBox With {.Name = "comboBoxCounty", .DropDownStyle = ComboBoxStyle.DropDownList}
    Friend labelCoordinateSystem As New Label With {.Name = "labelCoordinateSystem", .AutoSize = True}
    Friend WithEvents textBoxProject As New TextBox With {.Name = "textBoxProject"}
    Friend textBoxOutput As New TextBox With {.Name = "textBoxOutput", .ReadOnly = True}
    Friend WithEvents buttonCreate As New Button With {.Name = "buttonCreate", .Text = "Create"}
    Friend WithEvents buttonClose As New Button With {.Name = "buttonClose", .Text = "Close"}

    ''' <summary>openCreatedFile: whether Create opens the drawing it makes.</summary>
    Public Sub New(openCreatedFile As Boolean)
        openCreated = openCreatedFile
        Text = "Create File"
        ClientSize = New Size(520, 420)
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        Dim y As Integer = 12
        ' Each row puts its caption at x 12 and its control at x 130, then moves y down by the
        ' control's height plus 8. Because the list box is given a height of 110, the row after it
        ' starts 118 pixels lower.
        For Each row As KeyValuePair(Of String, Control) In New KeyValuePair(Of String, Control)() {
                New KeyValuePair(Of String, Control)("Control File", textBoxControlFile),
                New KeyValuePair(Of String, Control)("Discipline", comboBoxDiscipline),
                New KeyValuePair(Of String, Control)("File Group", comboBoxFileGroup),
                New KeyValuePair(Of String, Control)("File", listBoxFiles),
                New KeyValuePair(Of String, Control)("County", comboBoxCounty),
                New KeyValuePair(Of String, Control)("Coordinate System", labelCoordinateSystem),
                New KeyValuePair(Of String, Control)("Project Folder", textBoxProject),
                New KeyValuePair(Of String, Control)("New File", textBoxOutput)}
            Controls.Add(New Label With {.Text = row.Key, .Location = New Point(12, y + 3), .AutoSize = True})
            row.Value.Location = New Point(130, y)
            ' 130 + 260 ends at 390, which leaves room for buttonBrowse at 395 and buttonLoad at
            ' 440. The other controls run from 130 to 505, the same right edge as buttonLoad and
            ' buttonClose (405 + 100).
            row.Value.Width = If(row.Value Is textBoxControlFile, 260, 375)
            If row.Value Is listBoxFiles Then row.Value.Height = 110
            Controls.Add(row.Value)
            y += row.Value.Height + 8
        Next
        buttonBrowse.SetBounds(395, 12, 40, 22)
        buttonLoad.SetBounds(440, 12, 65, 22)
        ' After the loop, y is the top of the next free row, so the Create and Close buttons sit
        ' just below the last field.
        buttonCreate.SetBounds(300, y + 8, 100, 26)
        buttonClose.SetBounds(405, y + 8, 100, 26)
        Controls.AddRange(New Control() {buttonBrowse, buttonLoad, buttonCreate, buttonClose})
        ' Pressing Escape clicks buttonClose.
        CancelButton = buttonClose
        ' Counties are listed sorted by name. None is selected at first, so the coordinate system
        ' label stays empty until the user picks one.
        For Each county As String In counties.Counties.Keys.OrderBy(Function(c) c)
            comboBoxCounty.Items.Add(county)
        Next
    End Sub

    Private Sub buttonBrowse_Click(sender As Object, e As EventArgs) Handles buttonBrowse.Click
        Using dialog As New OpenFileDialog With {.Filter = "Control files (*.xlsx)|*.xlsx"}
            If dialog.ShowDialog(Me) = DialogResult.OK Then
                textBoxControlFile.Text = dialog.FileName
                ' Choosing a workbook loads it straight away, so Load is only needed after the
                ' path is typed or edited by hand.
                LoadControlFile()
            End If
        End Using
    End Sub

    Private Sub buttonLoad_Click(sender As Object, e As EventArgs) Handles buttonLoad.Click
        LoadControlFile()
    End Sub

    ''' <summary>Reads the control workbook and lists its disciplines (none when it could not be read).</summary>
    Private Sub LoadControlFile()
        ' The three lists are cleared before the read result is checked, so a workbook that fails
        ' to read leaves all of them empty.
        control = New ControlFile(textBoxControlFile.Text)
        comboBoxDiscipline.Items.Clear()
        comboBoxFileGroup.Items.Clear()
        listBoxFiles.Items.Clear()
        If control.ControlFileObj Is Nothing Then Return
        For Each discipline As KeyValuePair(Of String, ControlFileGroup) In control.ControlFileObj
            comboBoxDiscipline.Items.Add(discipline.Key)
        Next
        ' Selecting the first discipline fires comboBoxDiscipline_SelectedIndexChanged. That
        ' handler selects the first file group, which fills the file list, selects its first file
        ' and, through Names_Changed, sets the output name.
        If comboBoxDiscipline.Items.Count > 0 Then comboBoxDiscipline.SelectedIndex = 0
    End Sub

    Private Function SelectedDiscipline() As ControlFileGroup
        ' The discipline is found by its displayed text. First throws if no key matches.
        Return control.ControlFileObj.First(Function(d) d.Key = comboBoxDiscipline.Text).Value
    End Function

    Private Function SelectedRecords() As List(Of ControlFileRecord)
        ' These guards return an empty list before a workbook is loaded or a group is chosen, so
        ' the file list and output name stay empty.
        If control Is Nothing OrElse control.ControlFileObj Is Nothing OrElse comboBoxFileGroup.Text = "" Then Return New List(Of ControlFileRecord)
        Return SelectedDiscipline().ControlFileGroupList.First(Function(g) g.Key = comboBoxFileGroup.Text).Value.Records
    End Function

    Private Function SelectedRecord() As ControlFileRecord
        If listBoxFiles.SelectedIndex < 0 Then Return Nothing
        ' The list box index is used directly as the record index. This works because
        ' comboBoxFileGroup_SelectedIndexChanged adds the descriptions in record order, and it
        ' means duplicate descriptions still map to different records.
        Return SelectedRecords()(listBoxFiles.SelectedIndex)
    End Function

    Private Sub comboBoxDiscipline_SelectedIndexChanged(sender As Object, e As EventArgs) Handles comboBoxDiscipline.SelectedIndexChanged
        comboBoxFileGroup.Items.Clear()
        For Each group As KeyValuePair(Of String, ControlFileRecordList) In SelectedDiscipline().ControlFileGroupList
            comboBoxFileGroup.Items.Add(group.Key)
        Next
        If comboBoxFileGroup.Items.Count > 0 Then comboBoxFileGroup.SelectedIndex = 0
    End Sub

    Private Sub comboBoxFileGroup_SelectedIndexChanged(sender As Object, e As EventArgs) Handles comboBoxFileGroup.SelectedIndexChanged
        listBoxFiles.Items.Clear()
        For Each record As ControlFileRecord In SelectedRecords()
            listBoxFiles.Items.Add(record.Description)
        Next
        If listBoxFiles.Items.Count > 0 Then listBoxFiles.SelectedIndex = 0
    End Sub

    Private Sub comboBoxCounty_SelectedIndexChanged(sender As Object, e As EventArgs) Handles comboBoxCounty.SelectedIndexChanged
        Dim county As County = counties.GetCountyObjectByName(comboBoxCounty.Text)
        ' A name that finds no county clears the label instead of leaving the previous county's
        ' system.
        labelCoordinateSystem.Text = If(county Is Nothing, "", county.CoordinateSystem)
    End Sub

    ''' <summary>
    ''' The output name depends only on the file and the project folder, so a county change does not
    ''' recompute it.
    ''' </summary>
    Private Sub Names_Changed(sender As Object, e As EventArgs) Handles listBoxFiles.SelectedIndexChanged, textBoxProject.TextChanged
        textBoxOutput.Text = OutputFilename()
    End Sub

    ''' <summary>The new drawing: the file's base name in its default folder of the project; "" until both are chosen.</summary>
    Private Function OutputFilename() As String
        Dim record As ControlFileRecord = SelectedRecord()
        If record Is Nothing OrElse textBoxProject.Text = "" Then Return ""
        ' For example, project "C:\P", DefaultFolder "Design" and BaseFilename "Road" give
        ' "C:\P\Design\Road.dwg". A rooted DefaultFolder replaces the project part, as
        ' Path.Combine does.
        Return Path.Combine(textBoxProject.Text, record.DefaultFolder, record.BaseFilename & ".dwg")
    End Function

    ''' <summary>The file's template, beside the control workbook unless it is a full path.</summary>
    Private Function TemplateFilename(record As ControlFileRecord) As String
        If Path.IsPathRooted(record.Template) Then Return record.Template
        ' For example, workbook "C:\Std\Control.xlsx" with template "T\A.dwg" resolves to
        ' "C:\Std\T\A.dwg".
        Return Path.Combine(Path.GetDirectoryName(textBoxControlFile.Text), record.Template)
    End Function

    Private Sub buttonCreate_Click(sender As Object, e As EventArgs) Handles buttonCreate.Click
        Dim record As ControlFileRecord = SelectedRecord()
        ' The name is recomputed here rather than read from textBoxOutput.
        Dim output As String = OutputFilename()
        If record Is Nothing OrElse output = "" Then
            MsgBox("Choose a file and a project folder", MsgBoxStyle.Exclamation, Text)
            Return
        End If
        Dim template As String = TemplateFilename(record)
        If Not File.Exists(template) Then
            MsgBox("Template file: " & template & vbCrLf & " Cannot be found", MsgBoxStyle.Exclamation, Text)
            Return
        End If
        If File.Exists(output) Then
            ' Any answer other than Yes leaves the existing file untouched.
            If MsgBox("File: " & output & " already exists. Would you like to replace file?", MsgBoxStyle.YesNo, "File Exists") <> MsgBoxResult.Yes Then Return
        End If
        ' This creates the default folder and any missing parents. It does nothing when the folder
        ' already exists.
        Directory.CreateDirectory(Path.GetDirectoryName(output))
        ' Overwrite is allowed here because an existing file has either just been confirmed for
        ' replacement or does not exist.
        File.Copy(template, output, True)
        ' The copy carries over the template's read-only attribute and its timestamp. Clearing the
        ' attribute and setting the write time to now makes the new drawing editable and dated as
        ' new.
        Dim copied As New FileInfo(output) With {.IsReadOnly = False}
        copied.LastWriteTime = DateTime.Now
        If openCreated Then
            ' False opens the drawing for writing. The lines below rely on it being the active
            ' document when the Civil application is asked for ActiveDocument.
            Dim doc As Document = Core.Application.DocumentManager.Open(output, False)
            ' With no county chosen, the drawing is still opened but its coordinate system is left
            ' as the template set it.
            Dim county As County = counties.GetCountyObjectByName(comboBoxCounty.Text)
            If county IsNot Nothing Then
                ' The lock is needed to change the document's settings from a form rather than
                ' from inside a command.
                Using doc.LockDocument()
                    Autodesk.Civil.ApplicationServices.CivilApplication.ActiveDocument.Settings.DrawingSettings.UnitZoneSettings.CoordinateSystemCode = county.CoordinateSystem
                End Using
            End If
        End If
    End Sub

    Private Sub buttonClose_Click(sender As Object, e As EventArgs) Handles buttonClose.Click
        ' This closes the form. Because the button is also the CancelButton, Escape takes the same
        ' path.
        Close()
    End Sub
End Class
