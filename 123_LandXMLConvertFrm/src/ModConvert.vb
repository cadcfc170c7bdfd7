Imports System.Xml.Serialization
Imports LandXMLNamespace
Imports Modules = LandXMLConvertModules.LandXMLConvertModules

Module ModConvert

    ''' <summary>
    ''' Runs one conversion. args are {input LandXML, SRV file, KCP file, INP file, log file,
    ''' default z}. The input is read into Modules.lxml through NamespaceIgnore, checked,
    ''' and converted to SRV/KCP and INP (each module reads the form's check boxes); then, when the
    ''' form's XML check boxes choose points or chains, the document regrouped by gb is written with
    ''' XTWFND to the form's XML output. Without a form every output is written and the XML output
    ''' is the input's name with "_Grouped.xml". Returns True when a conversion logged errors.
    ''' </summary>
    Public Function Convert(ByVal args() As String, ByVal gb As GroupBy) As Boolean
        Dim frm As frmLandXMLConvert = LandXMLConvert.frmMain
        Dim formEnabled As Boolean = frm IsNot Nothing
        Dim bErrors As Boolean = False

        Using wlog As New IO.StreamWriter(args(4), False)
            wlog.WriteLine("LandXML conversion - " & args(0))
            wlog.WriteLine("")
            Try
                Using r As New IO.StreamReader(args(0))
                    Dim ser As New XmlSerializer(GetType(LandXML))
                    Modules.lxml = CType(ser.Deserialize(New NamespaceIgnore(r)), LandXML)
                End Using
            Catch ex As Exception
                wlog.WriteLine(" FAILED: Could not read LandXML file " & args(0) & ". Reason: " & If(ex.InnerException IsNot Nothing, ex.InnerException.Message, ex.Message))
                Return True
            End Try

            Modules.VerifyLandXML(wlog)
            bErrors = Modules.Convert2CAiCE(args(1), args(2), wlog, args(5), frm, formEnabled)
            bErrors = Modules.Convert2GEOPAK(args(3), wlog, frm, formEnabled) Or bErrors

            Dim xmlfile As String = IO.Path.Combine(IO.Path.GetDirectoryName(args(0)), IO.Path.GetFileNameWithoutExtension(args(0)) & "_Grouped.xml")
            Dim xmlPoints As Boolean = True
            Dim xmlChains As Boolean = True
            Dim removeSurvey As Boolean = False
            If formEnabled Then
                xmlfile = frm.TextBoxOutXML.Text
                xmlPoints = frm.CheckBoxXMLPoints.Checked
                xmlChains = frm.CheckBoxXMLChains.Checked
                removeSurvey = frm.CheckBoxRemoveSurveyMetadata.Checked
            End If
            If xmlPoints Or xmlChains Then
                wlog.WriteLine("Writing LandXML - " & xmlfile)
                Dim grouped As LandXML = Modules.XMLGroupBy(gb, wlog, removeSurvey)
                If Not xmlPoints Then grouped.CgPoints = Nothing
                If Not xmlChains Then grouped.PlanFeatures = Nothing
                Using sw As New IO.StreamWriter(xmlfile, False, New System.Text.UTF8Encoding(False))
                    Dim ser As New XmlSerializer(GetType(LandXML))
                    ser.Serialize(New XTWFND(sw), grouped)
                End Using
            End If
            If formEnabled Then frm.ToolStripProgressBar1.PerformStep()
            wlog.WriteLine("Conversion finished" & If(bErrors, " with errors.", "."))
        End Using
        Return bErrors
    End Function

End Module
