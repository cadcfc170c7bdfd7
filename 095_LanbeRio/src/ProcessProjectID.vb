' Loads the project-ID XML named in the window's TextBoxProjectIdXML into the module-level PID and
' copies its values into the LanbeRio window's fields. Contract, road, county and firm values come
' from the first entries of their lists, and segment mileposts give the gross length. Each
' professional of record fills a name box and a number box chosen by area of responsibility.
Imports WeldaNia

Module ProcessProjectID

    ''' <summary>
    ''' Replaced by the result of Read on every call, so it holds the most recently loaded project
    ''' data between calls.
    ''' </summary>
    Private PID As New KeySheetIndexLib.ProjectIdData

    Friend Function AccessProjectIdData(ByVal win1 As LanbeRio) As String

        PID = PID.Read(win1.TextBoxProjectIdXML.Text)

        ' An exception in this block skips the rest of the block, but the manager and professional
        ' sections below still run; they sit outside the Try, so their exceptions reach the
        ' caller.
        Try
            win1.TextBoxFpid3.Text = PID.Fin
            win1.ContractNo.Text = PID.Id.Identification.Contract.Number
            ' Only the first state road and the first segment are used here; county values are
            ' upper-cased.
            win1.TextBoxStateRoadNumber.Text = PID.Id.Location.StateRoads.SRNumber.First.ToString
            win1.TextBoxCountyNumber.Text = PID.Id.Location.Segments.Segment.First.County.ToString.ToUpper
            win1.TextBoxCountyName.Text = PID.Id.Location.Segments.Segment.First.CountyName.ToString.ToUpper
            ' The same firm value fills both ShopDwgsSub and PreparedBy.
            win1.ShopDwgsSub.Text = PID.Id.Management.ProjectBy.Firm.ToString.ToUpper
            win1.PreparedBy.Text = PID.Id.Management.ProjectBy.Firm.ToString.ToUpper

            ' Each pass overwrites both length boxes, so only the last segment's length stays
            ' displayed.
            For Each strSeg As ProjectIdXMLData.SegmentXmlData In PID.Id.Location.Segments.Segment
                Dim txt As String

                Dim BegMP = strSeg.BegMilePost
                Dim EndMp = strSeg.EndMilePost
                ' Example: BegMilePost 1.25 and EndMilePost 3.75 give 2.5, shown as "2.500" miles
                ' and, times 5280, "13200.00" feet.
                txt = CStr(CDbl(EndMp) - CDbl(BegMP))
                win1.GrossLenthMiles.Text = Format(CDbl(txt) * (1), "0.000")
                win1.GrossLengthFeet.Text = Format(CDbl(txt) * (5280), "0.00")

            Next

        Catch ex As Exception
        End Try

        win1.PeltelinPM.Text = PID.Id.Management.PELTELINManager.ToString.ToUpper

        For Each strEOR As ProjectIdXMLData.ProfessionalOfRecordXmlData In PID.Id.Management.ProfessionalOfRecord
        Next

        Dim strTmp As String
        Dim strName As String
        Dim strnamestring As String
        ' For each professional, the upper-cased area of responsibility is compared with fixed
        ' discipline names; areas not listed are ignored, and a later entry with the same area
        ' overwrites an earlier one's boxes.
        For Each strEOR As ProjectIdXMLData.ProfessionalOfRecordXmlData In PID.Id.Management.ProfessionalOfRecord
            If strEOR.AreaOfResponsibility.ToString.ToUpper = "ROADWAY" Then
                ' The Name is split by position: all but its last 8 characters form the name and
                ' its last 6 form the number. Example: "ENGINEER, 123456" (16 characters) gives
                ' "ENGINEER" and "123456", and the ", " between them appears in neither. A Name
                ' shorter than 8 characters gives Left a negative length, which raises an
                ' exception.
                strTmp = strEOR.Name.ToString.ToUpper.Length
                strName = strEOR.Name.ToString.ToUpper
                strName = Left(strName, strTmp - 8)
                win1.TextBoxEOR.Text = strName
                strnamestring = strEOR.Name.ToString.ToUpper
                strnamestring = Right(strnamestring, 6)
                win1.TxtBoxERnumber.Text = strnamestring

            End If
            ' Signing goes to TextBox3 (name) and TextBox1 (number).
            If strEOR.AreaOfResponsibility.ToString.ToUpper = "SIGNING" Then
                strTmp = strEOR.Name.ToString.ToUpper.Length
                strName = strEOR.Name.ToString.ToUpper
                strName = Left(strName, strTmp - 8)
                win1.TextBox3.Text = strName
                strnamestring = strEOR.Name.ToString.ToUpper
                strnamestring = Right(strnamestring, 6)
                win1.TextBox1.Text = strnamestring
            End If
            ' Signals goes to TextBox4 and TextBox2.
            If strEOR.AreaOfResponsibility.ToString.ToUpper = "SIGNALS" Then
                strTmp = strEOR.Name.ToString.ToUpper.Length
                strName = strEOR.Name.ToString.ToUpper
                strName = Left(strName, strTmp - 8)
                win1.TextBox4.Text = strName
                strnamestring = strEOR.Name.ToString.ToUpper
                strnamestring = Right(strnamestring, 6)
                win1.TextBox2.Text = strnamestring
            End If
            ' ITS goes to TextBox5 and TextBox10.
            If strEOR.AreaOfResponsibility.ToString.ToUpper = "ITS" Then
                strTmp = strEOR.Name.ToString.ToUpper.Length
                strName = strEOR.Name.ToString.ToUpper
                strName = Left(strName, strTmp - 8)
                win1.TextBox5.Text = strName
                strnamestring = strEOR.Name.ToString.ToUpper
                strnamestring = Right(strnamestring, 6)
                win1.TextBox10.Text = strnamestring
            End If
            ' Lighting goes to TextBox6 and TextBox11.
            If strEOR.AreaOfResponsibility.ToString.ToUpper = "LIGHTING" Then
                strTmp = strEOR.Name.ToString.ToUpper.Length
                strName = strEOR.Name.ToString.ToUpper
                strName = Left(strName, strTmp - 8)
                win1.TextBox6.Text = strName
                strnamestring = strEOR.Name.ToString.ToUpper
                strnamestring = Right(strnamestring, 6)
                win1.TextBox11.Text = strnamestring
            End If
            ' Landscape goes to TextBox7 and TextBox12.
            If strEOR.AreaOfResponsibility.ToString.ToUpper = "LANDSCAPE" Then
                strTmp = strEOR.Name.ToString.ToUpper.Length
                strName = strEOR.Name.ToString.ToUpper
                strName = Left(strName, strTmp - 8)
                win1.TextBox7.Text = strName
                strnamestring = strEOR.Name.ToString.ToUpper
                strnamestring = Right(strnamestring, 6)
                win1.TextBox12.Text = strnamestring
            End If
            ' Architectural goes to TextBox8 and TextBox13.
            If strEOR.AreaOfResponsibility.ToString.ToUpper = "ARCHITECTURAL" Then
                strTmp = strEOR.Name.ToString.ToUpper.Length
                strName = strEOR.Name.ToString.ToUpper
                strName = Left(strName, strTmp - 8)
                win1.TextBox8.Text = strName
                strnamestring = strEOR.Name.ToString.ToUpper
                strnamestring = Right(strnamestring, 6)
                win1.TextBox13.Text = strnamestring
            End If
            ' Structural goes to TextBox9 and TextBox14.
            If strEOR.AreaOfResponsibility.ToString.ToUpper = "STRUCTURAL" Then
                strTmp = strEOR.Name.ToString.ToUpper.Length
                strName = strEOR.Name.ToString.ToUpper
                strName = Left(strName, strTmp - 8)
                win1.TextBox9.Text = strName
                strnamestring = strEOR.Name.ToString.ToUpper
                strnamestring = Right(strnamestring, 6)
                win1.TextBox14.Text = strnamestring
            End If

        Next

    End Function

End Module
