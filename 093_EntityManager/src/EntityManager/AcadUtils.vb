' Collects shared helpers for an AutoCAD Civil add-in, plus a small logger. AcadUtils exposes the
' current database, document and editor through shared properties, and every read helper opens its
' own transaction on that database. Those helpers read layers, multileader styles, text styles,
' text heights and annotative states, prompt the user for a distance or angle, and format numbers
' using the active Civil document's ambient distance and angle settings. ILog appends timestamped
' lines to a text file and forwards error messages to the Civil event log through a late-bound COM
' call.
Imports System.Windows.Forms
Imports System.IO
Imports System.IO.FileInfo

Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices

Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices

Imports Autodesk.Civil
Imports Autodesk.Civil.Geometry
Imports Autodesk.Civil.Settings

Namespace EntityManager

Public Class AcadUtils

    ''' <summary>
    ''' Returns the shared db value. StartTransaction and GetTextStyleHeight depend on it, while the
    ''' collection helpers read Document.Database instead.
    ''' </summary>
    Public Shared ReadOnly Property Database() As Database
        Get
            Return db
        End Get
    End Property

    Public Shared ReadOnly Property Document() As Autodesk.AutoCAD.ApplicationServices.Document
        Get
            Return doc
        End Get
    End Property

    Public Shared ReadOnly Property Editor() As Editor
        Get
            Return ed
        End Get
    End Property

    ''' <summary>
    ''' The caller owns the returned transaction and must dispose it; every caller in this class
    ''' wraps it in a Using block.
    ''' </summary>
    Public Shared Function StartTransaction() As Transaction
        Return db.TransactionManager.StartTransaction()
    End Function

    ''' <summary>
    ''' Returns the text size stored on a text style record, or NaN when the id is invalid or does
    ''' not open as a TextStyleTableRecord, so callers must test with Double.IsNaN rather than
    ''' compare to zero.
    ''' </summary>
    Public Shared Function GetTextStyleHeight(ByVal id As ObjectId) As Double

        Dim ht As Double= Double.NaN
        If id.IsValid Then
            Using tr As Transaction = AcadUtils.StartTransaction()
                Using textStyle As TextStyleTableRecord = TryCast(tr.GetObject(id, OpenMode.ForRead), TextStyleTableRecord)
                    If Not textStyle Is Nothing Then
                        ht = textStyle.TextSize
                    End If
                    ' Commit only ends this read-only transaction; nothing was opened for write.
                    tr.Commit()
                End Using
            End Using
        End If

        Return ht

    End Function

    ''' <summary>
    ''' Prompts for a 2D distance on the command line and returns True only when the user supplies a
    ''' value. On cancel or any other status the ByRef distance stays 0.0, because it is reset
    ''' before prompting.
    ''' </summary>
    Public Shared Function GetDistanceValue(ByRef distance As Double, ByVal prompt As String) As Boolean
        Dim ok As Boolean= False
        distance = 0.0#
        ' The leading line feed starts the prompt on a fresh command line.
        Dim pdo As New PromptDistanceOptions(vbLf + prompt)
        ' The default is the zero just assigned, so pressing Enter accepts 0.0 with an OK status.
        pdo.DefaultValue = distance
        pdo.Only2d = True
        pdo.UseBasePoint = False
        pdo.UseDashedLine = True
        pdo.UseDefaultValue = True
        Dim pdr As PromptDoubleResult = Editor.GetDistance(pdo)
        If pdr.Status = PromptStatus.OK Then
            distance = pdr.Value
            ok = True
        End If
        Return ok
    End Function

    ''' <summary>
    ''' Works like GetDistanceValue but uses a fixed angle prompt, with 0.0 as both the reset value
    ''' and the Enter default.
    ''' </summary>
    Public Shared Function GetRotationValue(ByRef rotation As Double) As Boolean
        Dim ok As Boolean = False
        rotation = 0.0#
        Dim pao As New PromptAngleOptions(vbLf + "Specify rotation angle: ")
        pao.UseDashedLine = True
        pao.UseDefaultValue = True
        pao.DefaultValue = rotation
        Dim res As PromptDoubleResult = Editor.GetAngle(pao)
        If res.Status = PromptStatus.OK Then
            rotation = res.Value
            ok = True
        End If
        Return ok
    End Function

    ''' <summary>
    ''' Maps layer names to their ids. With onAndThawed True, layers that are frozen or off are left
    ''' out, and nameless records are always skipped.
    ''' </summary>
    Public Shared Function GetLayers(ByVal onAndThawed As Boolean) As IDictionary(Of String, ObjectId)

        Dim layers As IDictionary(Of String, ObjectId) = _
                New Dictionary(Of String, ObjectId)

        Dim db As Database = Document.Database
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Try
                Dim layerTbl As LayerTable = TryCast(tr.GetObject(db.LayerTableId, OpenMode.ForRead), LayerTable)
                Dim id As ObjectId
                For Each id In layerTbl
                    ' The inner catch drops only the record that failed, so one unreadable layer
                    ' does not stop the loop.
                    Try
                        Dim ltr As LayerTableRecord = TryCast(tr.GetObject(id, OpenMode.ForRead), LayerTableRecord)
                        If Not ltr Is Nothing AndAlso ltr.Name.Length > 0 Then
                            If onAndThawed Then
                                ' The ContainsKey guard keeps the first id seen for a name, so Add
                                ' never throws on a duplicate key.
                                If Not ltr.IsFrozen AndAlso Not ltr.IsOff AndAlso Not layers.ContainsKey(ltr.Name) Then
                                    layers.Add(ltr.Name, id)
                                End If
                            Else
                                If Not layers.ContainsKey(ltr.Name) Then
                                    layers.Add(ltr.Name, id)
                                End If
                            End If
                        End If
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        'Do nothing.
                    Catch ex As System.Exception
                        'Do nothing
                    End Try
                Next
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                'Do nothing
            Catch ex As System.Exception
                'Do nothing
            End Try
            ' When the outer catch fires, for example because the table cast gave Nothing, the
            ' dictionary holds whatever was added before the failure, possibly nothing.
            tr.Commit()
        End Using

        Return layers

    End Function

    ''' <summary>
    ''' Maps multileader style names to ids by walking the database's multileader style dictionary.
    ''' Each entry's key is the style name and its value is the ObjectId.
    ''' </summary>
    Public Shared Function GetLeaderStyles() As IDictionary(Of String, ObjectId)

        Dim styles As IDictionary(Of String, ObjectId) = _
                New Dictionary(Of String, ObjectId)

        Dim db As Database = Document.Database
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Try
                Dim dict As DBDictionary = TryCast(tr.GetObject(db.MLeaderStyleDictionaryId, OpenMode.ForRead), DBDictionary)
                Dim entry As DictionaryEntry
                ' If the TryCast gave Nothing, this loop throws, and the outer catch returns an
                ' empty dictionary.
                For Each entry In dict
                    Try
                        If Not styles.ContainsKey(CStr(entry.Key)) Then
                            styles.Add(CStr(entry.Key), CType(entry.Value, ObjectId))
                        End If
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        'Do nothing.
                    Catch ex As System.Exception
                        'Do nothing.
                    End Try
                Next
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                'Do nothing
            Catch ex As System.Exception
                'Do nothing
            End Try
            tr.Commit()
        End Using

        Return styles

    End Function

    ''' <summary>
    ''' Maps text style names to ids, skipping empty names and keeping the first id for any repeated
    ''' name.
    ''' </summary>
    Public Shared Function GetTextStyles() As IDictionary(Of String, ObjectId)

        Dim styles As IDictionary(Of String, ObjectId) = _
                New Dictionary(Of String, ObjectId)

        Dim db As Database = Document.Database
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Try
                Dim textStyleTbl As TextStyleTable = TryCast(tr.GetObject(db.TextStyleTableId, OpenMode.ForRead), TextStyleTable)
                Dim id As ObjectId
                For Each id In textStyleTbl
                    Try
                        Dim tstr As TextStyleTableRecord = TryCast(tr.GetObject(id, OpenMode.ForRead), TextStyleTableRecord)
                        ' A record that fails the TryCast leaves tstr as Nothing, and the
                        ' NullReferenceException is swallowed by the inner catch, which skips that
                        ' id.
                        If Not tstr.Name Is Nothing AndAlso tstr.Name.Length > 0 AndAlso Not styles.ContainsKey(tstr.Name) Then
                            styles.Add(tstr.Name, id)
                        End If
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        'Do nothing.
                    Catch ex As System.Exception
                        'Do nothing.
                    End Try
                Next
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                'Do nothing
            Catch ex As System.Exception
                'Do nothing
            End Try
            tr.Commit()
        End Using

        Return styles

    End Function

    ''' <summary>
    ''' Returns the multileader style's Annotative state. NotApplicable is the fallback for an
    ''' invalid id, an object of another type, or any exception while reading.
    ''' </summary>
    Public Shared Function GetLeaderAnnotationState(ByVal id As ObjectId) As AnnotativeStates

        Dim state As AnnotativeStates = AnnotativeStates.NotApplicable
        If id.IsValid Then
            Using tr As Transaction = AcadUtils.StartTransaction()
                Try
                    Using mleaderStyle As MLeaderStyle = TryCast(tr.GetObject(id, OpenMode.ForRead), MLeaderStyle)
                        If Not mleaderStyle Is Nothing Then
                            state = mleaderStyle.Annotative
                        End If
                    End Using
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    'Do nothing.
                Catch ex As System.Exception
                    'Do nothing.
                End Try
                tr.Commit()
            End Using
        End If

        Return state

    End Function

    ''' <summary>
    ''' Same pattern as GetLeaderAnnotationState, applied to a text style record.
    ''' </summary>
    Public Shared Function GetTextAnnotationState(ByVal id As ObjectId) As AnnotativeStates

        Dim state As AnnotativeStates = AnnotativeStates.NotApplicable
        If id.IsValid Then
            Using tr As Transaction = AcadUtils.StartTransaction()
                Try
                    Using textStyle As TextStyleTableRecord = _
                            TryCast(tr.GetObject(id, OpenMode.ForRead), TextStyleTableRecord)
                        If Not textStyle Is Nothing Then
                            state = textStyle.Annotative
                        End If
                    End Using
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    'bury
                Catch ex As System.Exception
                    'bury
                End Try
                tr.Commit()
            End Using
        End If

        Return state

    End Function

    ''' <summary>
    ''' Formats a distance using the active Civil document's ambient distance precision, rounding,
    ''' unit and sign settings. Example with meters, precision 2, Decimal rounding, Bracket sign and
    ''' a factor of 1: -12.345 rounds to -12.35, becomes "-12.35m", and is returned as "(12.35m)".
    ''' </summary>
    Public Shared Function FormatDistanceValue(distance As Double) As String
        Dim doc = CivilApplication.ActiveDocument
        Dim precision As Integer = doc.Settings.DrawingSettings.AmbientSettings.Distance.Precision.Value
        Dim rounding As RoundingType = doc.Settings.DrawingSettings.AmbientSettings.Distance.Rounding.Value
        Dim sign As SignType = doc.Settings.DrawingSettings.AmbientSettings.Distance.Sign.Value

        Select Case rounding
            Case RoundingType.Decimal
                ' Rounding happens here, before UnitsString converts the value. The "F" format
                ' below then fixes the number of decimals shown.
                distance = Math.Round(distance, precision)

            Case RoundingType.Integer
                ' Integer rounding truncates toward zero, so 3.7 and -3.7 become 3 and -3. They
                ' are still printed with the configured decimals, for example "3.00".
                distance = Math.Truncate(distance)
        End Select
        ' UnitsString changes distance in place into the display unit and returns only the suffix
        ' text.
        Dim units As String = UnitsString(distance, _
                            doc.Settings.DrawingSettings.AmbientSettings.Distance.Unit.Value)
        Dim retval As String = distance.ToString("F" + precision.ToString) + units

        Select Case sign
            Case SignType.Bracket
                If distance < 0.0 Then
                    ' Remove(0, 1) drops the leading minus sign before the parentheses are added.
                    retval = "(" + retval.Remove(0, 1) + ")"
                End If

            Case SignType.Force
                ' Force adds a plus only to positive values; zero and negative values are left as
                ' formatted.
                If distance > 0.0 Then
                    retval = "+" + retval
                End If
        End Select
        Return retval
    End Function

    ''' <summary>
    ''' Applies only the ambient angle precision; no rounding mode, sign rule or unit suffix is used
    ''' for angles.
    ''' </summary>
    Public Shared Function FormatAngleValue(angle As Double) As String
        Dim doc = CivilApplication.ActiveDocument
        Dim precision As Integer = doc.Settings.DrawingSettings.AmbientSettings.Angle.Precision.Value
        Return angle.ToString("F" + precision.ToString)
    End Function


    ''' <summary>
    ''' Scales the ByRef distance by the conversion factor from the drawing units to the chosen
    ''' display unit and returns the matching suffix. For example, a drawing in feet shown in meters
    ''' multiplies by the feet-to-meters factor and returns "m". An unlisted unit type keeps a
    ''' factor of 1.0 and an empty suffix.
    ''' </summary>
    Private Shared Function UnitsString(ByRef distance As Double, value As LinearUnitType) As String
        Dim unitss = String.Empty
        Dim fromUnit As UnitsValue
        Dim units As Double = 1.0
        fromUnit = GetDrawingUnits()

        Select Case value
            Case LinearUnitType.Centimeters
                units = UnitsConverter.GetConversionFactor(fromUnit, UnitsValue.Centimeters)
                unitss = "cm"

            Case LinearUnitType.Decimeters
                units = UnitsConverter.GetConversionFactor(fromUnit, UnitsValue.Decimeters)
                unitss = "dm"

            Case LinearUnitType.Feet
                units = UnitsConverter.GetConversionFactor(fromUnit, UnitsValue.Feet)
                ' A single quote marks feet.
                unitss = "'"

            Case LinearUnitType.Inches
                units = UnitsConverter.GetConversionFactor(fromUnit, UnitsValue.Inches)
                ' The doubled quote yields a single double-quote character, which marks inches.
                unitss = """"

            Case LinearUnitType.Kilometers
                units = UnitsConverter.GetConversionFactor(fromUnit, UnitsValue.Kilometers)
                unitss = "km"

            Case LinearUnitType.Meters
                units = UnitsConverter.GetConversionFactor(fromUnit, UnitsValue.Meters)
                unitss = "m"

            Case LinearUnitType.Miles
                units = UnitsConverter.GetConversionFactor(fromUnit, UnitsValue.Miles)
                unitss = "miles"

            Case LinearUnitType.Millimeters
                units = UnitsConverter.GetConversionFactor(fromUnit, UnitsValue.Millimeters)
                unitss = "mm"

            Case LinearUnitType.Yards
                units = UnitsConverter.GetConversionFactor(fromUnit, UnitsValue.Yards)
                unitss = "yd"
        End Select

        distance = distance * units
        Return unitss
    End Function

    ''' <summary>
    ''' Returns Feet when there is no active Civil document. Otherwise it maps the drawing unit to
    ''' Feet or Meters, and any drawing unit other than feet is treated as meters.
    ''' </summary>
    Private Shared Function GetDrawingUnits() As UnitsValue
        Dim mydrawingunits As UnitsValue = UnitsValue.Feet
        Dim doc = CivilApplication.ActiveDocument
        If doc Is Nothing Then Return mydrawingunits

        If doc.Settings Is Nothing AndAlso doc.Settings.DrawingSettings Is Nothing AndAlso doc.Settings.DrawingSettings.UnitZoneSettings Is Nothing Then
            Return mydrawingunits
        End If

        Dim tempunit = doc.Settings.DrawingSettings.UnitZoneSettings.DrawingUnits
        If tempunit = DrawingUnitType.Feet Then
            mydrawingunits = UnitsValue.Feet
        Else
            mydrawingunits = UnitsValue.Meters
        End If

        Return mydrawingunits
    End Function

End Class

''' <summary>
''' Writes log lines to a file. The file path is fixed by the constructor and then read through
''' Filepath.
''' </summary>
Public Class ILog

    Private _filepath As String
    ''' <summary>
    ''' Starts True and is set False after the first failed open or write; from then on AppendToLog
    ''' skips the file for the life of this instance.
    ''' </summary>
    Private _viable As Boolean = True
    Private _sw As StreamWriter

    ''' <summary>
    ''' A name with no backslash is placed under LocalAppData, while a name containing one is used
    ''' as given. The two startup lines go through AppendToLog as information, so they reach only
    ''' the file.
    ''' </summary>
    Public Sub New(filename As String)
        If InStr(filename, "\") < 1 Then
            _filepath = System.IO.Path.Combine(LocalAppData, filename)
        Else
            _filepath = filename
        End If
        AppendToLog("Startup: " & TimeStamp() & " " & System.Reflection.Assembly.GetExecutingAssembly().FullName, _
                    AeccEventMessageType.aeccEventMessageInformation, _
                    System.Reflection.Assembly.GetExecutingAssembly().FullName)
        AppendToLog("AppPath: " & TimeStamp() & " " & System.Reflection.Assembly.GetExecutingAssembly().Location, _
                    AeccEventMessageType.aeccEventMessageInformation, _
                    System.Reflection.Assembly.GetExecutingAssembly().Location)
    End Sub

    ''' <summary>
    ''' Combines Now's short date and long time; the exact text follows the current culture.
    ''' </summary>
    Public Function TimeStamp() As String
        Return Now.ToShortDateString & " : " & Now.ToLongTimeString
    End Function

    ''' <summary>
    ''' Routes each message by type. Debug messages return at once and are never written, warnings
    ''' and errors also go to AddEvent, and everything else is appended to the file.
    ''' </summary>
    Private Sub AppendToLog(FormattedMessage As String, etype As AeccEventMessageType, RawMessage As String)
        Try
            Select Case etype
                Case AeccEventMessageType.aeccEventMessageDebug
                    Return 'exit out no logs in production
                Case AeccEventMessageType.aeccEventMessageInformation
                    'no change
                Case AeccEventMessageType.aeccEventMessageWarning
                    'append to CSP Event Log
                    AddEvent(etype, RawMessage)
                Case AeccEventMessageType.aeccEventMessageError
                    'append to CSP Event Log
                    AddEvent(etype, RawMessage)
            End Select
        Catch
            'do nothing.
        End Try

        If Not _viable Then Return
        Try
            ' Opening a new writer in append mode for each message keeps the file closed between
            ' calls.
            Using sw = New StreamWriter(Filepath, True)
                Try
                    sw.WriteLine(FormattedMessage)
                    ' Returning here after a successful write skips the line that marks the log as
                    ' unusable; any exception from opening or writing falls through to it.
                    Return
                Catch
                End Try
            End Using
        Catch

        End Try
        _viable = False
    End Sub

    Public Sub Debug(message As String)
        AppendToLog("Debug  : " & TimeStamp() & " " & message, AeccEventMessageType.aeccEventMessageDebug, message)
    End Sub

    Public Sub [Error](message As String)
        AppendToLog("Error  : " & TimeStamp() & " " & message, AeccEventMessageType.aeccEventMessageError, message)
    End Sub

    Public Sub Info(message As String)
        AppendToLog("Inform : " & TimeStamp() & " " & message, AeccEventMessageType.aeccEventMessageInformation, message)
    End Sub

    Public Sub Warn(message As String)
        AppendToLog("Warn   : " & TimeStamp() & " " & message, AeccEventMessageType.aeccEventMessageWarning, message)
    End Sub

    ''' <summary>
    ''' These values are passed unchanged as the event type to the COM AddEvent call.
    ''' </summary>
    Enum AeccEventMessageType
        aeccEventMessageInformation = 1
        aeccEventMessageWarning = 2
        aeccEventMessageError = 3
        aeccEventMessageDebug = 4
    End Enum

    Public ReadOnly Property Filepath() As String
        Get
            Return _filepath
        End Get
    End Property

    ''' <summary>
    ''' Acts only on error messages, so the warning branch in AppendToLog has no effect here. It
    ''' gets the Civil application object by ProgID through late-bound COM and adds the message
    ''' under the source "Entity Manager". Any failure is ignored.
    ''' </summary>
    Public Shared Sub AddEvent(ByVal etype As AeccEventMessageType, _
                        ByVal message As String)
        If (AeccEventMessageType.aeccEventMessageError = etype) Then
            Try
                Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication.GetInterfaceObject("AeccXUiLand.AeccApplication.10.4").ActiveDocument.Database.AddEvent(etype, "Entity Manager", message)
            Catch
                'Do nothing just continue. Don't fail on something trivial.
            End Try
        End If
    End Sub

End Class

End Namespace
