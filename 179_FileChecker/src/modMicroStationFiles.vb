Imports System.IO
Imports QCStandards

''' <summary>
''' The MicroStation Files page: design file names against the compliance rules (Non-Standard File
''' Names, Critical Files) and the project's QC reports (Quality Control Reports).
''' </summary>
Module modMicroStationFiles

    ''' <summary>
    ''' Tests every design file (.dgn) of the project against the compliance rules: a name that a
    ''' rule of its own discipline folder matches is OK (green), one that only another discipline's
    ''' rule matches is flagged (goldenrod), and one that no rule matches is non-standard (red).
    ''' Files whose rule is critical also go to the Critical File Report. Then lists the project's
    ''' QC reports. Returns False on an error.
    ''' </summary>
    Friend Function LoadMicroStationFiles() As Boolean
        Try
            fmain.ListViewMSFileNames.Items.Clear()
            fmain.ListViewMSFileNamesAll.Items.Clear()
            fmain.ListViewCriticalFileReport.Items.Clear()
            For Each de As DictionaryEntry In slAllProjectFiles
                If StopProcessing Then Exit For
                Dim fi As New FileInfo(de.Key.ToString)
                If fi.Extension.ToLower <> ".dgn" Then Continue For

                Dim status As String
                Dim matched As String = ""
                Dim kolor As Color
                Dim cd As ComplianceData = ComplianceData.FindDescriptionData(fi, False)
                If cd IsNot Nothing Then
                    status = "OK"
                    kolor = Color.Green
                Else
                    cd = ComplianceData.FindDescriptionData(fi, True)
                    If cd IsNot Nothing Then
                        status = "Name belongs to discipline " & cd.Discipline & "."
                        kolor = Color.Goldenrod
                    Else
                        status = "Non-standard file name."
                        kolor = Color.Red
                    End If
                End If
                If cd IsNot Nothing Then
                    cd.Found = True
                    matched = cd.Name
                End If

                Dim lvi As New ListViewItem(Path.GetFileNameWithoutExtension(fi.Name).ToLower)
                lvi.SubItems.Add(ExtensionNoDot(fi).ToLower)
                lvi.SubItems.Add(MakeRelative(fi.DirectoryName).ToLower)
                lvi.SubItems.Add(status)
                lvi.SubItems.Add(matched)
                lvi.ForeColor = kolor
                If status <> "OK" Then fmain.ListViewMSFileNames.Items.Add(CType(lvi.Clone, ListViewItem))
                fmain.ListViewMSFileNamesAll.Items.Add(lvi)

                If cd IsNot Nothing AndAlso cd.isCritical Then
                    Dim cri As New ListViewItem(lvi.Text)
                    cri.SubItems.Add(lvi.SubItems(1).Text)
                    cri.SubItems.Add(lvi.SubItems(2).Text)
                    cri.SubItems.Add("Critical")
                    cri.SubItems.Add(cd.Name)
                    cri.SubItems.Add(cd.Description)
                    cri.ForeColor = kolor
                    fmain.ListViewCriticalFileReport.Items.Add(cri)
                End If
            Next
            NothingToReport(fmain.ListViewMSFileNames)
            NothingToReport(fmain.ListViewCriticalFileReport)
            fmain.LoadComments(fmain.ListViewMSFileNames)
            fmain.LoadComments(fmain.ListViewMSFileNamesAll)
            If Not DigitalDelivery Then LoadDesignAttributes()
            Return SearchForQCReports()
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The Design Attributes page (classic delivery): one row per design file of the project's
    ''' Index.xml with its sheet numbers, model names and reference files; a file that isn't on
    ''' disk is red. Without Index.xml the page has nothing to report.
    ''' </summary>
    Private Sub LoadDesignAttributes()
        fmain.ListViewAttributeData.Items.Clear()
        fmain.ListViewAttributeDataAll.Items.Clear()
        If EDIndexLoaded AndAlso PAI IsNot Nothing AndAlso PAI.Folders IsNot Nothing Then
            For Each fai As FolderAttributeInfo In PAI.Folders
                If fai.Files Is Nothing Then Continue For
                For Each afi As AttributeInfo2004 In fai.Files
                    If afi Is Nothing OrElse afi.NAME Is Nothing Then Continue For
                    Dim md As KeySheetFiles.cDgnMetadata = afi.DgnMetadata
                    Dim sheets As New List(Of String)
                    Dim models As New List(Of String)
                    Dim refs As New List(Of String)
                    If md IsNot Nothing AndAlso md.SheetMetadata IsNot Nothing Then
                        sheets.AddRange(md.SheetMetadata.Select(Function(si) si.SheetNumber))
                    End If
                    If md IsNot Nothing AndAlso md.Models IsNot Nothing AndAlso md.Models.Model IsNot Nothing Then
                        For Each m As KeySheetFiles.cDgnMetadata.cModels.cModel In md.Models.Model
                            models.Add(m.name)
                            If m.ReferenceFiles IsNot Nothing AndAlso m.ReferenceFiles.ReferenceFile IsNot Nothing Then refs.AddRange(m.ReferenceFiles.ReferenceFile)
                        Next
                    End If
                    Dim lvi As New ListViewItem(Path.GetFileNameWithoutExtension(afi.NAME).ToLower)
                    lvi.SubItems.Add(Path.GetExtension(afi.NAME).TrimStart("."c).ToLower)
                    lvi.SubItems.Add(MakeRelative(Path.GetDirectoryName(Path.Combine(ProjectPath, afi.NAME))).ToLower)
                    lvi.SubItems.Add(String.Join(", ", sheets))
                    lvi.SubItems.Add(String.Join(", ", models))
                    lvi.SubItems.Add(String.Join(", ", refs.Distinct()))
                    If File.Exists(Path.Combine(ProjectPath, afi.NAME)) Then
                        lvi.SubItems.Add("OK")
                        lvi.ForeColor = Color.Green
                    Else
                        lvi.SubItems.Add("File not found on disk.")
                        lvi.ForeColor = Color.Red
                        fmain.ListViewAttributeData.Items.Add(CType(lvi.Clone, ListViewItem))
                    End If
                    fmain.ListViewAttributeDataAll.Items.Add(lvi)
                Next
            Next
        End If
        NothingToReport(fmain.ListViewAttributeData)
        fmain.LoadComments(fmain.ListViewAttributeData)
    End Sub

    ''' <summary>
    ''' Fills the QC report list with every text file of the project that has one of the two
    ''' report titles of the settings on one of its first lines, and selects the first, which
    ''' loads it.
    ''' Returns False on an error.
    ''' </summary>
    Friend Function SearchForQCReports() As Boolean
        Try
            fmain.ComboBoxQCFileList.Items.Clear()
            fmain.ListViewQCReport.Items.Clear()
            For Each de As DictionaryEntry In slAllProjectFiles
                Dim fi As New FileInfo(de.Key.ToString)
                If fi.Extension.ToLower <> ".txt" OrElse Not fi.Exists Then Continue For
                ' The title is on one of the first lines (a QC report starts with its hash line).
                Dim isReport As Boolean = File.ReadLines(fi.FullName).Take(10).Any(
                    Function(l) l.Trim.StartsWith(My.Settings.PELTELIN_QC_SEARCH_TITLE, StringComparison.OrdinalIgnoreCase) OrElse
                                l.Trim.StartsWith(My.Settings.PELTELIN_GDM_SEARCH_TITLE, StringComparison.OrdinalIgnoreCase))
                If isReport Then fmain.ComboBoxQCFileList.Items.Add(fi.FullName)
            Next
            If fmain.ComboBoxQCFileList.Items.Count > 0 Then
                fmain.ComboBoxQCFileList.SelectedIndex = 0
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Lists one row per design file of a QC report (its "Label: value" lines: Filename, QC Status,
    ''' Compliance, Rule, Last Modified date, Last Modified by), judged against the file's
    ''' compliance rule: critical, below the rule's compliance threshold, or failed are red.
    ''' Returns False when the report can't be read.
    ''' </summary>
    Friend Function ProcessSelectedQCReport(ByVal QCReportFile As String) As Boolean
        Try
            fmain.ListViewQCReport.Items.Clear()
            Dim lines() As String = File.ReadAllLines(QCReportFile)
            Dim i As Integer = 0
            While i < lines.Length
                If lines(i).StartsWith("Filename:") Then
                    Dim item As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                    item("Filename") = LabelValue(lines(i))
                    Dim j As Integer = i + 1
                    While j < lines.Length AndAlso lines(j).Trim <> "" AndAlso Not lines(j).StartsWith("Filename:")
                        Dim c As Integer = lines(j).IndexOf(":"c)
                        If c > 0 Then item(lines(j).Substring(0, c).Trim) = LabelValue(lines(j))
                        j += 1
                    End While
                    AddQCReportRow(item)
                    i = j
                Else
                    i += 1
                End If
            End While
            NothingToReport(fmain.ListViewQCReport)
            fmain.LoadComments(fmain.ListViewQCReport)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Function LabelValue(ByVal line As String) As String
        Dim c As Integer = line.IndexOf(":"c)
        If c < 0 Then Return line.Trim
        Return line.Substring(c + 1).Trim
    End Function

    Private Function ItemValue(ByVal item As Dictionary(Of String, String), ByVal key As String) As String
        If item.ContainsKey(key) Then Return item(key)
        Return ""
    End Function

    Private Sub AddQCReportRow(ByVal item As Dictionary(Of String, String))
        Dim fname As String = ItemValue(item, "Filename")
        ' The report holds the file's path as written on the machine that made it.
        Dim name As String = fname.Substring(Math.Max(fname.LastIndexOf("\"c), fname.LastIndexOf("/"c)) + 1)
        Dim folder As String = ""
        If name.Length < fname.Length Then folder = MakeRelative(fname.Substring(0, fname.Length - name.Length - 1))
        Dim compliance As String = ItemValue(item, "Compliance")
        Dim qcStatus As String = ItemValue(item, "QC Status")
        Dim cd As ComplianceData = ComplianceData.FindDescriptionData(name, True)

        Dim lvi As New ListViewItem(Path.GetFileNameWithoutExtension(name).ToLower)
        lvi.SubItems.Add(Path.GetExtension(name).TrimStart("."c).ToLower)
        lvi.SubItems.Add(folder.ToLower)
        lvi.SubItems.Add(If(cd IsNot Nothing AndAlso cd.isCritical, "Yes", ""))
        lvi.SubItems.Add(compliance)
        lvi.SubItems.Add(ItemValue(item, "Added Since"))
        lvi.SubItems.Add(ItemValue(item, "Last Modified date"))
        lvi.SubItems.Add(ItemValue(item, "Last Modified by"))
        lvi.SubItems.Add(ItemValue(item, "Rule"))

        Dim status As String = qcStatus
        Dim kolor As Color = Color.Green
        If qcStatus.IndexOf("fail", StringComparison.OrdinalIgnoreCase) >= 0 Then kolor = Color.Red
        If cd IsNot Nothing Then
            If cd.CompThresholdMet(compliance) Then
                status = status & " (compliance below " & cd.CompThreshold.ToString & "%)"
                kolor = Color.Red
            End If
            If cd.isCritical AndAlso kolor = Color.Red Then status = status & " Critical file."
        End If
        lvi.SubItems.Add(status)
        lvi.ForeColor = kolor
        fmain.ListViewQCReport.Items.Add(lvi)
    End Sub

End Module
