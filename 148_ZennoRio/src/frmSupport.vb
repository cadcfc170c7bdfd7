' Builds a picture catalogue from the .jpg files in the executable's folder, sorted by file name,
' and shows a text file named after the selected picture. It also shows version lines read from
' two registry keys. Load must run first, because it sets ExePath, which the selection handler and
' the install-folder menu item use to find files. Most menu handlers hand a web address to
' explorer.exe and then close the form. The exit button ends the whole application instead.
Imports System.IO

Public Class frmSupport
    ' Class level variables
    Public ExePath As String
    ''' <summary>
    ''' Holds the form's height as of the most recent Resize event.
    ''' </summary>
    Public FixedHeight As Long
    Public TempPath As String = System.IO.Path.GetTempPath()

    Public Sub frmSupport_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' The path given is the executable file itself, so Parent is the folder holding it. For
        ' example, C:\Tools\Apps\Staff\x.exe gives ExePath C:\Tools\Apps\Staff.
        Dim exeDir As New DirectoryInfo(Application.ExecutablePath)
        ExePath = exeDir.Parent.FullName
        Dim rootPath As String = exeDir.Root.FullName

        Dim im As Image
        Dim fi As FileInfo
        Dim lst As New List(Of FileInfo)

        ' GetFiles with only a pattern searches this folder alone, not its subfolders.
        For Each fiCur As System.IO.FileInfo In exeDir.Parent.GetFiles("*.jpg")
            lst.Add(fiCur)
        Next
        ' Sorting by name gives a fixed order, so list positions and ImageList indexes follow the
        ' file names.
        lst.Sort(AddressOf CompareByFilename)

        Dim ThmnlHght As Integer
        Dim ThmnlWdth As Integer

        For Each fi In lst
            ' The thumbnail size comes from the ImageList, so each picture is scaled to exactly
            ' that size whatever its own proportions.
            ThmnlHght = ImageList1.ImageSize.Height
            ThmnlWdth = ImageList1.ImageSize.Width
            ' GetThumbnailImage returns a separate image, so the Using block can dispose the
            ' full-size bitmap and release the file while the thumbnail is kept.
            Using src As Image = Bitmap.FromFile(fi.FullName)
                im = src.GetThumbnailImage(ThmnlWdth, ThmnlHght, Nothing, IntPtr.Zero)
            End Using
            ' The tag is the upper-cased name with ".JPG" removed, so "Road (A).jpg" becomes "ROAD
            ' (A)". This tag later names the .info file for the picture.
            im.Tag = fi.Name.ToUpper.Replace(".JPG", "")
            ' This key replacement is case-sensitive, so "Road.JPG" keeps its extension in the key
            ' while "Road.jpg" becomes "Road".
            Me.ImageList1.Images.Add(fi.Name.Replace(".jpg", ""), im)
            ' The visible text drops brackets and parentheses ("ROAD (A)" becomes "ROAD A"), but
            ' the item's Tag keeps the bracketed form for the .info lookup. The image index is the
            ' thumbnail just added, at Count - 1.
            LstPick.Items.Add(CStr(im.Tag.Replace(")", "").Replace("(", "").Replace("]", "").Replace("[", "")), Me.ImageList1.Images.Count - 1).Tag = im.Tag
        Next
        Call GetVersion()
        ' Selecting the first item raises ItemSelectionChanged, which loads its notes; with no
        ' .jpg files beside the exe, nothing is selected.
        If Me.LstPick.Items.Count > 0 Then
            Me.LstPick.Items(0).Selected = True
        End If
    End Sub
    Private Function GetVersion()

        Dim RegVersion As String
        Dim RegProductVer As String
        ' Passing Nothing as the default gives Nothing when either the key or the value is
        ' missing.
        RegVersion = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Autodesk\AutoCAD\R24.3\ACAD-7100\ProductInfo\Autodesk Civil 3D 2024\", "BuildVer", Nothing)
        ' In VB a Nothing string compares equal to "", so a missing registry value takes this
        ' branch.
        If RegVersion = "" Then
            RegVersion = "Autodesk C3D Is Not Installed"
            TextBox2.Text = RegVersion
        Else
            TextBox2.Text = "Autodesk C3D Version = " + RegVersion + " Civil 3D 2024"
        End If

        RegProductVer = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\PELTELIN\PELTELIN2024.C3D\", "ProductVersion", Nothing)
        ' If the value is missing, Nothing joins as an empty string, so the line shows the label
        ' with nothing after it.
        TextBox3.Text = "PELTELIN 2024 Version = " + RegProductVer

    End Function
    ''' <summary>
    ''' Matches the Comparison(Of FileInfo) signature that List.Sort takes. It compares names only,
    ''' since every file comes from the same folder.
    ''' </summary>
    Private Function CompareByFilename(x As FileInfo, y As FileInfo) As Integer
        Return x.Name.CompareTo(y.Name)
    End Function

    ''' <summary>
    ''' This fires on deselection as well as selection, each time for e.Item. When the selection
    ''' moves, the old item's event comes first and the new item's last, so the box ends up showing
    ''' the new item's notes.
    ''' </summary>
    Private Sub LstPicks_ItemSelectionChanged(sender As Object, e As ListViewItemSelectionChangedEventArgs) Handles LstPick.ItemSelectionChanged
        RichTextBox1.Clear()
        ' For the tag "ROAD (A)" this reads ExePath\ROAD (A).info. The upper-cased tag still
        ' matches on a case-insensitive file system.
        Dim InfoLoc As New FileInfo(ExePath & "\" & e.Item.Tag & ".info")
        ' With no matching .info file, the box stays empty after the Clear above.
        If InfoLoc.Exists Then
            Dim sr_info As StreamReader
            sr_info = InfoLoc.OpenText
            RichTextBox1.Text = sr_info.ReadToEnd
            sr_info.Close()
        End If
    End Sub

    Private Sub Support_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Resize
        FixedHeight = Me.Height
    End Sub

    ''' <summary>
    ''' With UseShellExecute, the shell chooses the program for the link text, such as the default
    ''' browser for a web address.
    ''' </summary>
    Private Sub RichTextBox1_LinkClicked(sender As Object, e As LinkClickedEventArgs) Handles RichTextBox1.LinkClicked
        Dim sInfo As New ProcessStartInfo(e.LinkText)
        sInfo.UseShellExecute = True
        System.Diagnostics.Process.Start(sInfo)
    End Sub

    ''' <summary>
    ''' The address goes to explorer.exe as an argument, and explorer passes it to the default
    ''' handler. The form then closes.
    ''' </summary>
    Private Sub PELTELINWorkFlowsToolStripMenuItem_Click(sender As Object, e As EventArgs)
        Dim PELTELINGovSite As String = "http://www.roadsagency.example/cadd/downloads/publications/civil3dworkflows/index.html"
        System.Diagnostics.Process.Start("explorer.exe", PELTELINGovSite)
        Me.Close()
    End Sub

    Private Sub PictureBox1_Click(sender As Object, e As EventArgs) Handles PictureBox1.Click
        ' Late-bound COM: the voice object is created by ProgID, and Speak is resolved at run
        ' time.
        Dim speechEngine = CreateObject("sapi.spvoice")
        speechEngine.speak("Regional Roads Agency, - Production Support Office - CAD ")
    End Sub
    Private Sub BRIRINIXHomePageToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles BRIRINIXHomePageToolStripMenuItem.Click
        Dim PELTELINGovSite As String = "http://www.roadsagency.example/cadd/"
        System.Diagnostics.Process.Start("explorer.exe", PELTELINGovSite)
        Me.Close()
    End Sub
    Private Sub BRIRINIXPublicationsToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles BRIRINIXPublicationsToolStripMenuItem1.Click
        Dim PELTELINGovSite As String = "http://www.roadsagency.example/cadd/downloads/publications/publications.shtm"
        System.Diagnostics.Process.Start("explorer.exe", PELTELINGovSite)
        Me.Close()
    End Sub

    Private Sub CADDProductionCriteriaHandbookCPCHToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CADDProductionCriteriaHandbookCPCHToolStripMenuItem.Click
        ' The address is passed straight to Process.Start instead of going through explorer.exe as
        ' the other handlers do.
        System.Diagnostics.Process.Start("http://www.roadsagency.example/cadd/downloads/publications/CADDManual/default.shtm")
        Me.Close()
    End Sub

    Private Sub StateOfFloridaCountyMApsToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles StateOfFloridaCountyMApsToolStripMenuItem1.Click
        Dim PELTELINGovSite As String = "http://www.roadsagency.example/geospatial/countymap.shtm"
        System.Diagnostics.Process.Start("explorer.exe", PELTELINGovSite)
        Me.Close()
    End Sub

    Private Sub PELTELINCivil3DWorkFlowsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PELTELINCivil3DWorkFlowsToolStripMenuItem.Click
        System.Diagnostics.Process.Start("https://www.youtube.com/channel/EXAMPLE_CHANNEL_ID")
        Me.Close()
    End Sub

    Private Sub OfficeOfDesignPublicationsToolStripMenuItem_Click_1(sender As Object, e As EventArgs)
        Dim PELTELINGovSite As String = "http://www.roadsagency.example/design/publicationsList.shtm"
        System.Diagnostics.Process.Start("explorer.exe", PELTELINGovSite)
        Me.Close()
    End Sub

    Private Sub FDOTC3DPostedWebinarsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles FDOTC3DPostedWebinarsToolStripMenuItem.Click
        Dim PELTELINGovSite As String = "http://www.roadsagency.example/cadd/downloads/webinars/Posted.shtm#loadSection"
        System.Diagnostics.Process.Start("explorer.exe", PELTELINGovSite)
        Me.Close()
    End Sub

    Private Sub PELTELINAutodeskResourcesToolStripMenuItem1_Click(sender As Object, e As EventArgs)
        Dim PELTELINGovSite As String = "http://www.roadsagency.example/cadd/main/autodeskresources.shtm"
        System.Diagnostics.Process.Start("explorer.exe", PELTELINGovSite)
        Me.Close()
    End Sub

    Private Sub AASHTOWebsiteToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AASHTOWebsiteToolStripMenuItem.Click
        Dim PELTELINGovSite As String = "http://www.transportation.org"
        System.Diagnostics.Process.Start("explorer.exe", PELTELINGovSite)
        Me.Close()
    End Sub

    Private Sub MUTCDToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MUTCDToolStripMenuItem.Click
        Dim PELTELINGovSite As String = "http://mutcd.fhwa.dot.gov/"
        System.Diagnostics.Process.Start("explorer.exe", PELTELINGovSite)
        Me.Close()
    End Sub

    Private Sub SHSMHomePageToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SHSMHomePageToolStripMenuItem.Click
        Dim PELTELINGovSite As String = "http://mutcd.fhwa.dot.gov/ser-shs_millennium.htm"
        System.Diagnostics.Process.Start("explorer.exe", PELTELINGovSite)
        Me.Close()
    End Sub

    ''' <summary>
    ''' End stops the whole application at once, while the other handlers use Me.Close, which only
    ''' closes this form.
    ''' </summary>
    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click
        End
    End Sub

    Private Sub CADDGoToMeetingToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CADDGoToMeetingToolStripMenuItem.Click
        Dim PELTELINGovSite As String = "http://www.roadsagency.example/cadd/main/gotomeeting.shtm"
        System.Diagnostics.Process.Start("explorer.exe", PELTELINGovSite)
        Me.Close()
    End Sub

    Private Sub EmailCADDSupportToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EmailCADDSupportToolStripMenuItem.Click
        ' Late binding means no Outlook reference is needed at build time.
        Dim outlookApp As Object = Nothing
        Try
            ' If Outlook cannot be created, the error is swallowed, outlookApp stays Nothing, no
            ' message is made, and the form still closes.
            outlookApp = CreateObject("Outlook.Application")
        Catch ex As Exception
        End Try
        If (outlookApp IsNot Nothing) Then
            ' Item type 0 is a mail item in Outlook's object model.
            Dim blackberryMessage As Object = outlookApp.CreateItem(0)
            blackberryMessage.To = "cadd.support@roadsagency.example"
            blackberryMessage.subject = "Civil 3D 2020 😊 CADD Support Request"
            ' Display(True) shows the message modally, so Me.Close runs only after the user closes
            ' the message window.
            blackberryMessage.Display(True)
        End If
        Me.Close()
    End Sub

    Private Sub CADDWebSiteToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CADDWebSiteToolStripMenuItem.Click
        Dim PELTELINGovSite As String = "https://www.roadsagency.example/cadd/"
        System.Diagnostics.Process.Start("explorer.exe", PELTELINGovSite)
        Me.Close()
    End Sub

    Private Sub PELTELINStandardPlansToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PELTELINStandardPlansToolStripMenuItem.Click
        Dim PELTELINGovSite As String = "http://www.roadsagency.example/design/standardplans/"
        System.Diagnostics.Process.Start("explorer.exe", PELTELINGovSite)
        Me.Close()
    End Sub
    Private Sub PlansPreparationManualPPMToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PlansPreparationManualPPMToolStripMenuItem.Click
        Dim PELTELINGovSite As String = " https://www.roadsagency.example/roadway/FDM/"
        System.Diagnostics.Process.Start("explorer.exe", PELTELINGovSite)
        Me.Close()
    End Sub
    Private Sub ExploreFDOTC3DInstallDirectoryToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExploreFDOTC3DInstallDirectoryToolStripMenuItem.Click
        ' Lower-cases the executable folder and removes "apps\staff", so C:\Tools\Apps\Staff
        ' becomes "c:\tools\". If that segment is absent, the executable folder itself opens.
        Dim PELTELINGovSite As String = ExePath.ToLower.Replace("apps\staff", "")
        System.Diagnostics.Process.Start("explorer.exe", PELTELINGovSite)
        Me.Close()
    End Sub

    Private Sub PELTELINBasisOfEstimatesManualBOEToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PELTELINBasisOfEstimatesManualBOEToolStripMenuItem.Click
        Dim PELTELINGovSite As String = "https://www.roadsagency.example/programmanagement/estimates/documents/basisofestimatesmanual/boemanual"
        System.Diagnostics.Process.Start("explorer.exe", PELTELINGovSite)
        Me.Close()
    End Sub

    Private Sub PELTELINTrafficEngineeringAndOperationsOfficeToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles PELTELINTrafficEngineeringAndOperationsOfficeToolStripMenuItem1.Click
        Dim PELTELINGovSite As String = "http://www.roadsagency.example/traffic/"
        System.Diagnostics.Process.Start("explorer.exe", PELTELINGovSite)
        Me.Close()
    End Sub

    Private Sub OfficeOfDesignHomePageToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles OfficeOfDesignHomePageToolStripMenuItem1.Click
        Dim PELTELINGovSite As String = "http://www.roadsagency.example/design"
        System.Diagnostics.Process.Start("explorer.exe", PELTELINGovSite)
        Me.Close()
    End Sub

    Private Sub OfficeOfDesignsPublicationListToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OfficeOfDesignsPublicationListToolStripMenuItem.Click
        Dim PELTELINGovSite As String = "http://www.roadsagency.example/design/PublicationsList.shtm"
        System.Diagnostics.Process.Start("explorer.exe", PELTELINGovSite)
        Me.Close()
    End Sub

    Private Sub ROWAccessabilityGuidelinesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ROWAccessabilityGuidelinesToolStripMenuItem.Click
        Dim PELTELINGovSite As String = "https://www.access-board.gov/guidelines-and-standards/streets-sidewalks/public-rights-of-way/proposed-rights-of-way-guidelines"
        System.Diagnostics.Process.Start("explorer.exe", PELTELINGovSite)
        Me.Close()
    End Sub

    Private Sub AccessibilityGuidelinesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AccessibilityGuidelinesToolStripMenuItem.Click
        Dim PELTELINGovSite As String = "https://www.access-board.gov/guidelines-and-standards/buildings-and-sites/about-the-ada-standards/background/adaag"
        System.Diagnostics.Process.Start("explorer.exe", PELTELINGovSite)
        Me.Close()
    End Sub

    Private Sub NOAAATLAS14ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles NOAAATLAS14ToolStripMenuItem.Click
        Dim PELTELINGovSite As String = "https://hdsc.nws.noaa.gov/pfds/pfds_map_cont.html"
        ' Unlike the other link handlers, this one leaves the form open after starting the
        ' browser.
        System.Diagnostics.Process.Start("explorer.exe", PELTELINGovSite)

    End Sub
End Class
