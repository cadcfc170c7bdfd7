''' <summary>
''' Computes elevations along a vertical profile and turns a radius and angle into plane points.
''' CurrentProfileElementData picks a profile on first read: the first entry of the list held by the
''' first item of moduleLoadXML.Alignments. It keeps that profile's sorted element list and name,
''' and shows the name in the status bar. So the alignments must be loaded before the first read.
''' getElevationAtStation walks such a list and returns the elevation from the first line grade or
''' vertical curve whose station range holds the station. For curves it hands off to the circular,
''' symmetric or unsymmetric parabolic helpers by curve type.
''' </summary>
Module moduleElevationUtils
    Private _profileName As String = "Unknown"

    Private _currentProfileElementData As SortedList
    Public Property CurrentProfileElementData() As SortedList
        Get
            ' The profile is chosen once and cached; setting the property to Nothing makes the
            ' next read choose the first profile again.
            If _currentProfileElementData Is Nothing Then
                Dim lstAlignments As List(Of DictionaryEntry) = CType(moduleLoadXML.Alignments.Item(0).Value, List(Of DictionaryEntry))
                ' An empty list returns Nothing without caching, so every later read checks the
                ' alignments again.
                If lstAlignments.Count = 0 Then
                    Return Nothing
                End If
                Dim profileElement As System.Collections.DictionaryEntry = lstAlignments.Item(0)    'choose the first profile
                _currentProfileElementData = CType(profileElement.Value, SortedList)
                moduleMain.frmMain.ToolStripStatusLabel1.Text = "Now tracking elevation data from profile named - " & profileElement.Key
                _profileName = CType(profileElement.Key, String)
            End If
            Return _currentProfileElementData
        End Get
        Set(value As SortedList)
            _currentProfileElementData = value
        End Set
    End Property

    Public Property ProfileName() As String
        Get
            Return _profileName
        End Get
        Set(value As String)
            _profileName = value
        End Set
    End Property

    ''' <summary>
    ''' Returns 0.0 when the data is Nothing, when no element covers the station, or after an
    ''' exception, which is logged. A station on a shared boundary belongs to whichever element
    ''' comes first in the sorted list.
    ''' </summary>
    Public Function getElevationAtStation(station As Double, profileElementData As SortedList) As Double
        Try
            Dim elevation As Double = 0.0
            If profileElementData Is Nothing Then Return 0.0
            For Each profileElement As DictionaryEntry In profileElementData    'iterate thru Profile elements
                If profileElement.Value.GetType Is GetType(classLineData) Then
                    Dim curGrade As classLineData = TryCast(profileElement.Value, classLineData)
                    If curGrade IsNot Nothing Then
                        Dim beginStation As Double = curGrade.BeginStation
                        Dim endStation As Double = curGrade.EndStation
                        If station >= beginStation AndAlso station <= endStation Then  'this grade contains ele for station
                            ' A flat grade skips the division, so a zero-length flat element
                            ' cannot produce NaN.
                            If curGrade.Height <> 0 Then
                                ' Linear interpolation: BeginElevation 100, Length 50, Height 2,
                                ' station 25 past the start gives 100 + 25/50*2 = 101.
                                elevation = curGrade.BeginElevation + (station - beginStation) / curGrade.Length * curGrade.Height
                            Else
                                elevation = curGrade.BeginElevation
                            End If
                            Return elevation
                        End If
                    End If
                ElseIf profileElement.Value.GetType Is GetType(classCurveData) Then
                    Dim curve As classCurveData = TryCast(profileElement.Value, classCurveData)
                    If curve IsNot Nothing Then
                        Dim vpcSta As Double = curve.VPCSta
                        Dim vptSta As Double = curve.VPTSta
                        If station >= vpcSta AndAlso station <= vptSta Then   'current curve contains the elevation at the designated station
                            ' A curve type not listed here leaves elevation at 0.0, and that value
                            ' is still returned.
                            Select Case curve.Type
                                Case classCurveData.CurveType.Circular
                                    elevation = getCircularCurveElevation(station, curve)
                                Case classCurveData.CurveType.SymParabolic
                                    elevation = getSymParabolicCurveElevation(station, curve)
                                Case classCurveData.CurveType.UnsymParabolic
                                    elevation = getUnsymParabolicCurveElevation(station, curve)
                            End Select
                            Return elevation
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            moduleMain.WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                           " Reason: " & ex.Message, UpdateListView:=True)
        End Try
        Return 0.0
    End Function

    Private Function getCircularCurveElevation(station As Double, curve As classCurveData) As Double
        Dim elevation As Double = 0
        Try
            Dim stationOffsetFromCenter As Double = curve.CCSta - station
            ' Uses CCEle ± sqrt(R² − d²), where d is the distance from the curve center station.
            ' For example, R = 1000 and d = 600 give an offset of 800. Abs keeps the root real
            ' when d exceeds the radius.
            Dim elevationOfChord As Double = Math.Pow(Math.Abs(Math.Pow(curve.Radius, 2.0) - Math.Pow(stationOffsetFromCenter, 2.0)), 0.5)
            ' When the VPI sits above the center, the point is on the upper half of the circle, as
            ' on a crest; otherwise it is on the lower half.
            If curve.VPIEle > curve.CCEle Then
                elevation = curve.CCEle + elevationOfChord
            Else : elevation = curve.CCEle - elevationOfChord
            End If
        Catch ex As Exception
            ' When called from getElevationAtStation, the error reaches that method's handler,
            ' which logs it and returns 0.0.
            Throw ex
        End Try
        Return elevation
    End Function

    Public Function PointOnCircle(radius As Single, angleInDegrees As Single, origin As Drawing.PointF) As PointF
        ' For example, 90 degrees with radius 10 about (0,0) gives about (0,10).
        Dim angleInRadians As Single = angleInDegrees * Math.PI / 180.0
        Return PointOnCircleRadians(radius, angleInRadians, origin)
    End Function

    Public Function PointOnCircleRadians(radius As Single, angleInRadians As Single, origin As Drawing.PointF) As PointF
        Dim x As Single = CSng(radius * Math.Cos(angleInRadians)) + origin.X
        Dim y As Single = CSng(radius * Math.Sin(angleInRadians)) + origin.Y
        Return New PointF(x, y)
    End Function

    Public Function getSymParabolicCurveElevation(station As Double, curve As classCurveData) As Double
        Dim elevation As Double = 0
        Try
            ' A zero-length curve returns its start elevation instead of dividing by zero.
            If curve.Length = 0 Then Return curve.VPCEle
            Dim rateOfChange As Double = (curve.GradeOut - curve.GradeIn) * 100
            'r=(g2-g1)*100/(200*L)   rate of change
            elevation = (rateOfChange / (200 * curve.Length)) * ((station - curve.VPCSta) ^ 2) + (curve.GradeIn * (station - curve.VPCSta)) + curve.VPCEle
        Catch ex As Exception
            Throw ex
        End Try
        Return elevation
    End Function

    Public Function getUnsymParabolicCurveElevation(station As Double, curve As classCurveData) As Double
        Dim elevation As Double = 0
        Try
            ' At or before the VPI, offsets are measured forward from the VPC along the in-grade;
            ' after it, they are measured back from the VPT along the out-grade.
            If station <= curve.VPISta Then             'backside of curve
                If curve.LengthIn = 0 Then Return curve.VPCEle
                Dim rateOfChange As Double = (curve.GradeOut - curve.GradeIn) * 100
                ' GradeIn*100*(x/100) equals GradeIn*x, the elevation on the incoming tangent.
                Dim straightElevation As Double = curve.VPCEle + curve.GradeIn * 100 * ((station - curve.VPCSta) / 100)
                ' The parabolic offset is scaled by LengthOut/LengthIn and divided over the total
                ' length LengthIn + LengthOut.
                elevation = straightElevation + ((station - curve.VPCSta) ^ 2) * (curve.LengthOut / curve.LengthIn) * (rateOfChange / (200 * (curve.LengthIn + curve.LengthOut)))
            Else    'foreside of curve
                ' A zero-length forward half returns the VPI elevation instead of dividing by
                ' zero.
                If curve.LengthOut = 0 Then Return curve.VPIEle
                Dim rateOfChange As Double = (curve.GradeOut - curve.GradeIn) * 100
                Dim straightElevation As Double = curve.VPTEle - curve.GradeOut * 100 * ((curve.VPTSta - station) / 100)
                elevation = straightElevation + ((curve.VPTSta - station) ^ 2) * (curve.LengthIn / curve.LengthOut) * (rateOfChange / (200 * (curve.LengthIn + curve.LengthOut)))
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return elevation
    End Function
End Module
