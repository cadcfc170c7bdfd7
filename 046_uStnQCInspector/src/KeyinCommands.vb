Imports System.IO
Imports System.Text
Imports Bentley.Interop.MicroStationDGN
Imports PELTELIN.CADD.Standards
Imports PELTELIN.CADD.Standards.Domain


''' <summary>
''' The QC engine and the add-in's key-ins (commands.xml): the quick QC of a design file (on close with a
''' timed popup, or from a key-in with the results grid), the level translation grid and the batch picker.
''' An element fails when its level is not one of the rule's levels, or when its level wants ByLevel
''' colour, weight or line style and the element overrides it; a rule exception stored in
''' eng_data\&lt;rule&gt;_exception.csv lets the element pass.
''' </summary>
Public Class KeyinCommands

    ''' <summary>Key-in "uStnQCInspector QCQuick": detailed QC of the active design file in the results grid.</summary>
    Public Shared Sub QCQuickKeyin(ByVal unparsed As String)
        QCQuick(m_App.ActiveDesignFile.FullName, True, True)
    End Sub

    ''' <summary>Key-in "uStnQCInspector QCCheck": the summary QC with the timed popup, as on close.</summary>
    Public Shared Sub QCCheck(ByVal unparsed As String)
        QCQuick(m_App.ActiveDesignFile.FullName, False, True)
    End Sub

    ''' <summary>
    ''' interactive shows the results grid; otherwise the result appears in a popup for CloseDialogTime seconds.
    ''' </summary>
    Public Shared Sub QCQuick(ByVal filename As String, ByVal interactive As Boolean, ByVal showStatus As Boolean)
        If validRuleFile = True AndAlso stdsXMLData IsNot Nothing Then
            Dim resultsmessage As String
            Dim entityErrors As New Dictionary(Of String, clsEntityErrorList)
            Dim fileResults As clsFileError = ScanDesignFile(filename, entityErrors)
            If fileResults.inValidFilename Then
                resultsmessage = "Invalid filename: " + filename + " encountered." + Chr(10) + Chr(10) + "No matching rule file"
                If interactive Then MsgBox(resultsmessage, MsgBoxStyle.Critical) Else showClosingResults(resultsmessage, SystemIcons.Error, CloseDialogTime)
            ElseIf fileResults.isFileInCorrectFolder = False AndAlso Not interactive Then
                resultsmessage = "File not located in proper discipline folder: " + Chr(10) + filename
                showClosingResults(resultsmessage, SystemIcons.Error, CloseDialogTime)
            ElseIf fileResults.percent = 100 Then
                resultsmessage = "File: " + filename + Chr(10) + Chr(10) + "Compliance: 100%" +
                                 vbNewLine + "Number of Elements Scanned: " + fileResults.numEntities.ToString
                If interactive Then MsgBox(resultsmessage, MsgBoxStyle.Information) Else showClosingResults(resultsmessage, SystemIcons.Information, CloseDialogTime)
            Else
                resultsmessage = "File: " + filename + Chr(10) + Chr(10) + " Compliance: " & fileResults.percent & "%"
                If interactive Then
                    BuildDataGridView(filename, entityErrors, fileResults)
                Else
                    showClosingResults(resultsmessage, SystemIcons.Exclamation, CloseDialogTime)
                End If
            End If
        Else
            MsgBox("Invalid Rule file detected, processing has stopped", MsgBoxStyle.ApplicationModal)
        End If
    End Sub

    ''' <summary>
    ''' Shows the form for waitTime seconds, then disposes it.
    ''' </summary>
    Private Shared Sub showClosingResults(ByVal message As String, ByVal icon As System.Drawing.Icon, ByVal waitTime As Integer)
        Dim frm As New frmClosing()
        frm.lblMessage.Text = message
        frm.picBox.Image = icon.ToBitmap
        frm.Show()
        frm.Refresh()
        System.Threading.Thread.Sleep(waitTime * 1000)
        frm.Dispose()
    End Sub

    ''' <summary>
    ''' Checks every graphic element of every model of the active design file against the rule of the
    ''' file's name; errors are collected per model name.
    ''' </summary>
    Public Shared Function ScanDesignFile(ByVal filename As String, ByRef entityErrors As Dictionary(Of String, clsEntityErrorList)) As clsFileError
        Dim results As New clsFileError
        results.fileExceptions = New Dictionary(Of String, exceptionEntry)
        Dim baseName As String = Path.GetFileName(filename.Replace("\", "/"))
        Dim rule As String = Files.GetRuleName(baseName, stdsLookupXMLData, stdsXMLData)
        Dim ruleLevels As List(Of ConnectLevelData) = PELTELIN.CADD.Standards.Levels.GetConnectLevelsByFileName(baseName, stdsLookupXMLData, stdsXMLData, True)
        If rule = "" OrElse ruleLevels.Count = 0 Then
            results.inValidFilename = True
            Return results
        End If
        results.ruleFilename = rule
        results.isCriticalFile = Files.IsCriticalFile(baseName, stdsLookupXMLData)
        results.isFileInCorrectFolder = Files.IsFileInCorrectDirectory(filename, stdsLookupXMLData)
        results.isFileInCorrectFolderDetail = results.isFileInCorrectFolder
        Dim exceptionList As New List(Of ruleExceptions)
        frmDataGridView.loadExceptions(rule, filename, exceptionList)

        For Each model As ModelReference In m_App.ActiveDesignFile.Models
            Dim modelErrors As New clsEntityErrorList
            Dim elements As ElementEnumerator = model.Scan()
            While elements.MoveNext()
                Dim ele As Element = elements.Current
                If Not ele.IsGraphical Then Continue While
                results.numEntities += 1
                Dim entError As clsEntityError = CheckElement(ele, ruleLevels, exceptionList, results.fileExceptions)
                If entError IsNot Nothing Then
                    entError.model = model.Name
                    Dim key As New MicroStationDGN.DLong With {.Low = CInt(ele.ID And &HFFFFFFFFL), .High = CInt(ele.ID >> 32)}
                    modelErrors.entErrors(key) = entError
                    results.numErrors += 1
                End If
            End While
            If modelErrors.entErrors.Count > 0 Then entityErrors(model.Name) = modelErrors
        Next
        results.inValidLayersPresent = results.numErrors > 0
        If results.numEntities = 0 Then
            results.percent = 100
        Else
            results.percent = CInt(Math.Floor((results.numEntities - results.numErrors) * 100.0 / results.numEntities))
        End If
        Return results
    End Function

    ''' <summary>
    ''' The error of one element, or Nothing when it passes (directly or through an exception).
    ''' </summary>
    Private Shared Function CheckElement(ByVal ele As Element, ByVal levels As List(Of ConnectLevelData), ByVal exceptionList As List(Of ruleExceptions),
                                         ByRef fileExceptions As Dictionary(Of String, exceptionEntry)) As clsEntityError
        Dim levelName As String = ele.Level.Name
        Dim entError As New clsEntityError With {.objType = ele.Type.ToString & " (" & levelName & ")"}
        Dim levelData As ConnectLevelData = levels.FirstOrDefault(Function(l) String.Equals(l.LevelName, levelName, StringComparison.OrdinalIgnoreCase))
        Dim failed As Boolean = False
        If levelData Is Nothing Then
            entError.invalidlayer = levelName
            failed = True
        Else
            If levelData.IsByLevelColor AndAlso ele.Color <> -1 Then entError.invalidColor = ele.Color.ToString : failed = True
            If levelData.IsByLevelWeight AndAlso ele.LineWeight <> -1 Then entError.invalidWeight = ele.LineWeight.ToString : failed = True
            If levelData.IsByLevelLineStyle AndAlso ele.LineStyle.Name.ToLower <> "bylevel" Then entError.invalidLineType = ele.LineStyle.Name : failed = True
        End If
        If Not failed Then Return Nothing
        For Each ruleException As ruleExceptions In exceptionList
            If ruleException.level.ToLower = levelName.ToLower AndAlso ruleException.color = ele.Color.ToString AndAlso
               ruleException.weight = ele.LineWeight.ToString AndAlso ruleException.linestyle.ToLower = ele.LineStyle.Name.ToLower Then
                Dim entry As exceptionEntry = Nothing
                fileExceptions.TryGetValue(ruleException.name, entry)
                entry.numentries += 1
                entry.description = ruleException.description
                entry.numentriesString = entry.numentries.ToString
                fileExceptions(ruleException.name) = entry
                Return Nothing
            End If
        Next
        Return entError
    End Function

    ''' <summary>
    ''' Fills and shows the results grid: one row an element (model, element type (level), invalid level,
    ''' colour, weight, line style, element id, file, feature definition).
    ''' </summary>
    Public Shared Function BuildDataGridView(ByVal activeFilename As String, ByVal entityErrors As Dictionary(Of String, clsEntityErrorList), ByVal fileResults As clsFileError) As frmDataGridView
        Dim frm As New frmDataGridView
        frm.activefilename = activeFilename
        frm.rulefilename = fileResults.ruleFilename
        frm.qcyear = QCYear
        frm.errorEntities = fileResults.numErrors
        frm.totalEntities = fileResults.numEntities
        For Each modelErrors As KeyValuePair(Of String, clsEntityErrorList) In entityErrors
            For Each entry As KeyValuePair(Of MicroStationDGN.DLong, clsEntityError) In modelErrors.Value.entErrors
                Dim id As Long = (CLng(entry.Key.High) << 32) Or (CLng(entry.Key.Low) And &HFFFFFFFFL)
                frm.DataGridView1.Rows.Add(entry.Value.model, entry.Value.objType, entry.Value.invalidlayer, entry.Value.invalidColor,
                                           entry.Value.invalidWeight, entry.Value.invalidLineType, id.ToString, activeFilename, entry.Value.featureDefinition)
            Next
        Next
        frmDataGridView.SetQCStatusLabels(fileResults.percent, fileResults.ruleFilename, frm)
        datagridopen = True
        frm.Show()
        Return frm
    End Function

    ''' <summary>
    ''' Key-in "uStnQCInspector Translate": the level translation grid of the active design file, one row an element on
    ''' a level the rule does not hold (model, element type (level), legacy level, element id, file).
    ''' </summary>
    Public Shared Sub Translate(ByVal unparsed As String)
        Dim filename As String = m_App.ActiveDesignFile.FullName
        Dim entityErrors As New Dictionary(Of String, clsEntityErrorList)
        Dim fileResults As clsFileError = ScanDesignFile(filename, entityErrors)
        If fileResults.inValidFilename Then
            MsgBox("Invalid filename: " + filename + " encountered." + Chr(10) + Chr(10) + "No matching rule file", MsgBoxStyle.Critical)
            Return
        End If
        Dim frm As New frmTranslationGridView
        frm.activefilename = filename
        frm.rulefilename = fileResults.ruleFilename
        frm.qcyear = QCYear
        frm.errorEntities = fileResults.numErrors
        frm.totalEntities = fileResults.numEntities
        For Each modelErrors As KeyValuePair(Of String, clsEntityErrorList) In entityErrors
            For Each entry As KeyValuePair(Of MicroStationDGN.DLong, clsEntityError) In modelErrors.Value.entErrors
                Dim id As Long = (CLng(entry.Key.High) << 32) Or (CLng(entry.Key.Low) And &HFFFFFFFFL)
                If entry.Value.invalidlayer <> "" Then frm.DataGridView1.Rows.Add(entry.Value.model, entry.Value.objType, entry.Value.invalidlayer, id.ToString, filename)
            Next
        Next
        datagridopen = True
        frm.Show()
    End Sub

    ''' <summary>
    ''' Key-in "uStnQCInspector QCBatch": the batch picker; OK checks each listed file's name against the
    ''' standards (rule, critical, folder) and writes the report named in the picker.
    ''' </summary>
    Public Shared Sub QCBatch(ByVal unparsed As String)
        Using picker As New frmFolderPicker
            Dim active As String = m_App.ActiveDesignFile.FullName
            picker.txtFolder.Text = Path.GetDirectoryName(active)
            picker.listFiles(picker.txtFolder.Text)
            If picker.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Return
            Dim report As New StringBuilder
            report.AppendLine("QC Batch Report: " & picker.txtFolder.Text)
            For Each item As Object In picker.lbFilesToProcess.Items
                Dim file As String = item.ToString
                Dim baseName As String = Path.GetFileName(file.Replace("\", "/"))
                Dim rule As String = Files.GetRuleName(baseName, stdsLookupXMLData, stdsXMLData)
                If rule = "" Then
                    report.AppendLine(file & ",Invalid filename (no matching rule)")
                Else
                    report.AppendLine(file & "," & rule & ",Critical=" & Files.IsCriticalFile(baseName, stdsLookupXMLData).ToString &
                                      ",CorrectFolder=" & Files.IsFileInCorrectDirectory(file, stdsLookupXMLData).ToString)
                End If
            Next
            Dim reportName As String = picker.txtReportName.Text
            If reportName = "" Then reportName = Path.Combine(picker.txtFolder.Text, "QCBatchReport.txt")
            System.IO.File.WriteAllText(reportName, report.ToString)
        End Using
    End Sub

End Class
