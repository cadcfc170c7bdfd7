' Keeps the display styles in StyleManager in step with a pen style XML file. LoadPenStyles reads
' the user's saved file, or the embedded default if that fails. It then copies into StyleManager
' the pen whose name matches each Styles member. SavePenStyles does the reverse and writes every
' style back to the user's file.
Imports System.IO
Imports System.Reflection

Module moduleStyles

    ''' <summary>
    ''' GetDirectoryName drops the last folder of the per-user data path, so the file sits one level
    ''' above it.
    ''' </summary>
    Private myPenFilename As String = _
    Path.Combine(Path.GetDirectoryName( _
    Application.LocalUserAppDataPath), "PenStyleConfig.xml")

    Public StyleManager As New DisplayStyleManager

    ''' <summary>
    ''' Member names must equal the pen names in the config file exactly, because LoadPenStyles
    ''' matches them as strings. Administrative restarts the numbering at 100, so the members after
    ''' it run from 101 upward.
    ''' </summary>
    Public Enum Styles
        CgPoint
        Parcel
        Alignment
        Pnts
        Monument
        Natural_Boundary
        ProfSurf
        CrossSection
        CrossSectionDesign
        Breakline
        Boundary
        Contour
        GeomDesign
        [Structure]
        Pipe
        Highlight
        PlanFeature
        Administrative = 100
        Face
        ProfAlign1
        ProfAlign2
        ProfAlign3
        ProfAlign4
        ProfAlign5
        ProfAlign6
        ProfAlign7
        Reference
        Vector
        Control
        Sideshot
        Traverse
        Point
        XPoint
    End Enum

    Public Sub SavePenStyles()
        myPens = New PenStyles
        For Each sty As DisplayStyle In StyleManager.Styles.Values
            ' Color is saved by its Name, which is hex ARGB text for a color with no known name,
            ' and the dash style is saved as its integer; getColor and getDashstyle parse both
            ' forms back.
            myPens.Add(New PenStylesPen(sty.StyleName, sty.StyleColor.Name, _
            CStr(sty.StyleWeight), CStr(CInt(sty.PenDashStyle))))
        Next
        myPens.Write(myPenFilename)
    End Sub

    Public Sub LoadPenStyles()
        'Try to load personalized Pen Styles from the user's settings file
        Try
            Dim fi As New System.IO.FileInfo(myPenFilename)
            If fi.Exists Then
                myPens = PenStyles.Read(myPenFilename)
                If Not myPens Is Nothing _
                Then WriteLog("Information: Pen Styles read from, " & myPenFilename & ".")
            End If
            'Load Defaults
            If myPens Is Nothing Then
                Using rStream As Stream = _
                    Assembly.GetAssembly(frmMain.GetType).GetManifestResourceStream("LandXMLVisualizer.PenStyleConfig.xml")
                    myPens = PenStyles.Read(rStream)
                End Using
                WriteLog("Information: Pens Styles read from embedded resource.")
            End If

            Dim nStylesReferenced As Integer = System.Enum.GetValues(GetType(Styles)).Length
            For Each u As Styles In System.Enum.GetValues(GetType(Styles))
                Dim bfound As Boolean = False
                For Each pen As PenStylesPen In myPens.Items
                    ' The comparison is case sensitive, and the first pen with a matching name
                    ' wins; pens named after no enum member are ignored.
                    If u.ToString = pen.name Then
                        Try
                            StyleManager.AddReplaceDisplayStyle( _
                            New DisplayStyle(pen.name, _
                            getColor(pen), Convert.ToInt32(pen.weight), getDashstyle(pen)))
                            bfound = True
                            nStylesReferenced -= 1
                            Exit For
                        Catch ex As Exception
                            WriteLog("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                            Exit For
                        End Try
                    End If
                Next
                If Not bfound Then
                    WriteLog("Warning in: " & _
                             System.Reflection.MethodBase.GetCurrentMethod().Name & _
                             " Referenced pen style """ & u.ToString & """, not defined in PenStyleConfig.xml.")
                End If
            Next

            ' A nonzero count acts as True: with two members unmatched, the count stays at 2 and
            ' the summary warning is logged.
            If nStylesReferenced Then
                WriteLog("Warning in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: Not all pen styles referenced in the application are defined.")
            End If
        Catch ex As Exception
            WriteLog("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
    End Sub

    Private Function getColor(ByVal pen As PenStylesPen) As System.Drawing.Color
        Try
            Dim c As System.Drawing.Color = System.Drawing.Color.FromName(pen.color)
            Dim argb As Integer
            ' A name such as Red is a known color, but saved hex text such as ff123456 is not.
            ' That text is parsed as hex, giving a negative Integer whose top byte becomes alpha
            ' 255.
            If Not c.IsKnownColor AndAlso _
               Integer.TryParse(pen.color, Globalization.NumberStyles.HexNumber, Globalization.CultureInfo.InvariantCulture, argb) Then
                c = System.Drawing.Color.FromArgb(argb)
            End If
            Return c
        Catch ex As Exception
            WriteLog("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
        Return System.Drawing.Color.White
    End Function

    Private Function getDashstyle(ByVal spen As PenStylesPen) As System.Drawing.Drawing2D.DashStyle
        Try
            ' Enum.Parse accepts member names such as Dash as well as the numeric text
            ' SavePenStyles writes; anything else throws and the result is Solid.
            Return _
            DirectCast(System.Enum.Parse(GetType(System.Drawing.Drawing2D.DashStyle), spen.dash), System.Drawing.Drawing2D.DashStyle)
        Catch ex As Exception
            WriteLog("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
        Return System.Drawing.Drawing2D.DashStyle.Solid
    End Function

End Module
