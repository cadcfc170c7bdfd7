Option Compare Text
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime

Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.Geometry
Imports System.IO

Namespace EntityManagerCore
Module moduleUtilities
    ''' <summary>
    ''' Returns Nothing, not "", when no letter or digit remains. On an error the input is returned
    ''' unchanged.
    ''' </summary>
    Public Function ToAlphaNumeric(Value As String, Optional ToUpper As Boolean = True) As Object
        Try
            Dim sAnswer As String
            Dim sCharArray() As Char

            sAnswer = Nothing

            If ToUpper Then
                sCharArray = Trim(Value).ToUpper().ToCharArray()
            Else
                sCharArray = Trim(Value).ToCharArray()
            End If

            For Each c As Char In sCharArray
                If Char.IsLetterOrDigit(c) Then
                    sAnswer += c
                End If
            Next c

            Return sAnswer
        Catch ex As System.Exception
            Return Value
        End Try
    End Function

    Public Function GetSettingVariablePath(ByVal inPath As String) As String
        Dim tempPath As String = Trim(inPath)
        Dim Cmnt As Integer
        Try
            If Len(tempPath) = 0 Then
                GetSettingVariablePath = ""
                Exit Function
            End If

            ' Everything from the first "#" on is a comment, and a line that is only a comment
            ' returns "".
            Cmnt = InStr(tempPath, "#", CompareMethod.Text)
            If Cmnt > 0 Then tempPath = Trim(Left(tempPath, Cmnt - 1))

            If tempPath = "" Then
                GetSettingVariablePath = ""
                Exit Function
            End If

            Dim startIndex As Integer
            Dim endIndex As Integer
            Dim envVariableName As String
            Dim remainingPath As String
            startIndex = InStr(tempPath, "[", CompareMethod.Text)
            If startIndex > 0 Then
                endIndex = InStr(tempPath, "]", CompareMethod.Text)
                ' If the first "]" is not after the "[", Mid gets a negative length and throws;
                ' the catch returns the comment-stripped text as is. Text before "[" is discarded,
                ' and only the first bracket pair is expanded.
                envVariableName = Mid(tempPath, startIndex + 1, endIndex - (startIndex + 1))
                remainingPath = Mid(tempPath, endIndex + 1)
                ' Text after "]" must not start with a backslash, because Path.Combine returns a
                ' rooted second part alone. An unset variable gives an empty prefix, so only the
                ' remaining text comes back. Example: "[TEMP]Sub # note" with TEMP set to C:\T
                ' gives "C:\T\Sub".
                tempPath = Path.Combine(AppendSlash(Environment.GetEnvironmentVariable(envVariableName)), remainingPath) ' Assuming no file name wanted, hence "path"
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
        Return tempPath
    End Function

    Public Function AppendSlash(fs As String) As String
        Dim f As String
        f = Trim(fs)
        If f Is Nothing Then Return f
        If f.Length = 0 Then Return f
        If Mid(f, f.Length, 1) = "\" Then
            Return f
        End If
        AppendSlash = f & "\"
    End Function

    Public Function getValueByIndex(_string As String, _index As Integer, Optional _delimeter As String = "=") As String
        Try
            ' Extra pieces are rejoined onto piece 1 with the delimiter, so "a=b=c" gives "b=c" for index 1
            ' and "a" for index 0. An index past the pieces returns the whole input.
            Dim _str() As String = Split(_string, _delimeter)
            If _str.Length > 2 Then
                For i = 2 To _str.Length - 1
                    _str(1) &= _delimeter & _str(i)
                Next
            End If

            If _str.Length > _index Then
                Return _str(_index)
            End If

        Catch
        End Try
        getValueByIndex = _string
    End Function

    Public Function Compress(ByRef s1 As String) As String
        Dim n As String = ""
        Try
            ' Only spaces are collapsed; tabs stay. Example: " a   b " gives "a b". s1 itself is
            ' not changed.
            Dim sArray As String() = Split(s1, " ")
            For Each ss As String In sArray
                If ss <> "" Then n += ss + " "
            Next
            Compress = Trim(n)
            Exit Function
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
        Return s1
    End Function

    ''' <summary>
    ''' s1 is ByRef and is overwritten only on success, so the caller's variable changes too.
    ''' Example: "PIPE(18 IN)" becomes "PIPE (18 IN)". A space is forced before "(" and after ")",
    ''' the space after "(" is dropped, and runs of spaces collapse.
    ''' </summary>
    Public Function CleanupPayitemDescription(ByRef s1 As String) As String
        Try
            Dim factoredArray() As String
            Dim localString As String = ""
            Dim paddedDescription As String = ""
            Dim tempChar As Char = Nothing

            For Each ch As Char In s1
                Select Case ch
                    Case "("
                        paddedDescription += " " & ch
                    Case ")"
                        paddedDescription += ch & " "
                    Case Else
                        paddedDescription += ch
                End Select
            Next
            factoredArray = Split(paddedDescription, " ")
            For Each ss As String In factoredArray
                If ss <> "" Then
                    tempChar = ss(ss.Length - 1)
                    Select Case tempChar
                        Case "("
                            localString += ss
                        Case ")"
                            localString = LTrim(localString) + ss + " "
                        Case Else
                            localString += ss + " "
                    End Select
                End If
            Next

            localString = localString.Trim
            ' An empty result makes this index throw; the catch then logs and returns s1
            ' unchanged, as it does for a null input.
            tempChar = localString(0)
            ' Only a leading quote starts removal, so a trailing quote on its own is kept. A lone
            ' quote throws at the next index and leaves s1 unchanged.
            If tempChar = """" Then
                localString = localString.Substring(1) ' Remove first character
                tempChar = localString(localString.Length - 1) ' take final character
                If tempChar = """" Then
                    localString = localString.Substring(0, localString.Length - 1) ' Remove final character
                End If
            End If

            s1 = Trim(localString)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
        Return s1
    End Function

    ''' <summary>
    ''' Tokens of the second description already in the first are dropped, and the rest are appended
    ''' in parentheses. Example: "PIPE 18 IN" and "PIPE 24 IN" give "PIPE 18 IN (24)". If nothing is
    ''' new the result ends in "()". Repeats within the second description are kept.
    ''' </summary>
    Public Function MergeDescriptions(inDescription1 As String, inDescription2 As String) As String
        ' Inc token is already part of construct description only removing out of text tokens
        Try
            ' Parentheses become commas so "(24" and "24" match once the commas are stripped;
            ' commas left on appended tokens are tidied at the end.
            Dim tempDescription1 As String = Trim(inDescription1.Replace("(", ",").Replace(")", ","))
            Dim tempDescription2 As String = Trim(inDescription2.Replace("(", ",").Replace(")", ","))
            Dim finalDescription As String
            Dim factoredArray1() As String
            Dim factoredArray2() As String
            Dim uniqueArray As New Collection

            factoredArray1 = Split(tempDescription1, " ")
            For Each ss As String In factoredArray1
                Dim cleanToken = ss.Replace(",", "")
                ' Collection keys compare case-insensitively, so "In" matches "IN". The Contains
                ' check also keeps a repeated token from raising a duplicate-key error.
                If Not uniqueArray.Contains(cleanToken) Then uniqueArray.Add(ss, cleanToken)

            Next

            finalDescription = inDescription1 + " ("

            factoredArray2 = Split(tempDescription2, " ")
            For Each ss As String In factoredArray2
                Dim cleanToken = ss.Replace(",", "")
                If Not uniqueArray.Contains(cleanToken) Then finalDescription += ss + " "
            Next

            Return (Trim(finalDescription) + ")").Replace(",,", ",").Replace(",)", ")")

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try

        ' Reached on any error, such as a null description; concatenation treats Nothing as an
        ' empty string.
        Return inDescription1 + " (" + inDescription2 + ")"
    End Function


    Public Function isNotNumber(value As String) As Boolean
        Return Not isNumber(value)
    End Function
    Public Function isNumber(value As String) As Boolean
        Dim val As String = Trim(value)
        ' Spaces, hyphens and dots are ignored, so "1-2.3", "---" and an empty or null value all
        ' count as numbers.
        val = val.Replace(" ", "").Replace("-", "").Replace(".", "")
        For Each ch As Char In val
            If Not Char.IsDigit(ch) Then Return False
        Next
        Return True
    End Function

    Public Function RemoveNonCodeLetters(inText As String) As String
        Dim tempText As String = ""
        If inText <> "" Then
            ' This tests the second character, so a one-character input throws here, uncaught.
            ' Text whose second character is not a digit returns "".
            If Char.IsDigit(inText(1)) Then
                ' Keeps hyphens, spaces, digits and letters a to d. Option Compare Text makes
                ' these range checks case-insensitive.
                For Each ss As Char In inText
                    If Not (ss <> "-" AndAlso
                    ss <> " " AndAlso
                    Not (ss >= "0" And ss <= "9") AndAlso
                    Not (ss >= "a" And ss <= "d")) OrElse
                    (ss >= "A" And ss <= "D") Then ' exclude project variable

                        tempText += ss
                    End If
                Next
            End If
        End If
        RemoveNonCodeLetters = tempText
    End Function

    ' Reworked this because getstring does not allow for a return for no changes.
    Public Function GetAnyInput(Optional _message As String = "Enter to continue: ") As Boolean
        Try
            Dim peo As New PromptEntityOptions(vbLf & _message)
            peo.SetRejectMessage(vbLf & "Press Escape to exit: ")
            peo.AllowNone = True
            ' AllowNone lets Enter return None, which counts as continue; only Escape (Cancel)
            ' gives False. Picking an object or an error also returns True.
            Dim per As PromptEntityResult = ed.GetEntity(peo)
            If per.Status = PromptStatus.Cancel Then Return False
            Return True
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
        Return True
    End Function
    ' This functions uncolors all items in the drawing.
    Public Sub Unhighlight()
        ' find item currenly highlighted and removed the highlight.
        HighLight(New ObjectId)
    End Sub
    ' This functions removes highlighted color from payitem stored in CurrentObjectID and adds color highlight to selected marker.
    ' Hightlight is disabled because it causes the aperature to fly off durning use because it puts the software into full time calculation figuring out if it is too close to other items.
    Private Sub HighLight()
        HighLight(CurrentObjectID)
    End Sub

    ' This function is used with or without the new object being passed in. The /Unhighlight/ function calls this with the /empty/ current object it needs to 
    ' remove all current highlights.  Additional it finds highlighted item and removed heighlight.
    Public Sub HighLight(_objectId As ObjectId)
        ' Let current hilighted control be local since we just need to unhilight the precvious object and highlight current item.
        Static oldObjectId As ObjectId = New ObjectId

        ' Any failure is swallowed and skips the new highlight. An erased previous object is not
        ' opened.
        Try
            doc.TransactionManager.FlushGraphics() ' Keeps from the view from flickering
            ' Remove any hightlights.
            Using doc.LockDocument
                Using tr As Transaction = doc.TransactionManager.StartOpenCloseTransaction
                    ' Unhighlight current
                    If oldObjectId <> Nothing AndAlso Not oldObjectId.IsErased Then
                        Dim ActiveOD As Entity = tr.GetObject(oldObjectId, OpenMode.ForWrite)
                        ActiveOD.Unhighlight()
                    End If
                    If _objectId <> Nothing Then
                        ' Lets check to make se the marker an entity marker.  If so hightlight it.
                        Dim ActiveOD As Entity = tr.GetObject(_objectId, OpenMode.ForWrite)
                        If Not IsDBNull(ActiveOD) Then
                            ActiveOD.Highlight()
                            oldObjectId = _objectId
                        End If
                    End If
                    tr.Commit()
                End Using
            End Using
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        Catch ex As System.Exception
        End Try
    End Sub
    ' Tie in the aplication to the registration database folder/file. Call before linetypes are loaded.
    Public Sub AddRegAppTableRecord(tr As Transaction, doc As Document)
        Try
            ' Xdata can only be attached under an application name registered in this table. The
            ' table is upgraded to write only when a name is missing, and the caller commits tr.
            Dim app() As String = {"ACAD", "GradientColor1ACI", "GradientColor2ACI", "ZalroRa", "AeccUiQTOEntityPayItemData", "AeccUiQTOPayItemFormulaParameters"}

            Dim rt As RegAppTable = tr.GetObject(doc.Database.RegAppTableId,
                                                 OpenMode.ForRead, False)

            For Each app1 As String In app
                If Not rt.Has(app1) Then
                    rt.UpgradeOpen()
                    Dim ltr As New RegAppTableRecord
                    ltr.Name = app1
                    rt.Add(ltr)
                    tr.AddNewlyCreatedDBObject(ltr, True)
                End If
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    Public Function StripSlash(fs As String) As String
        Dim f = Trim(fs)
        ' An empty or null input throws, since Mid needs a start of at least 1.
        If Mid(f, f.Length, 1) = "\" Then
            StripSlash = Mid(f, 1, f.Length - 1)
        Else
            StripSlash = f
        End If
    End Function

    Public Function Unquote(s As String) As String
        ' Removes every quote, not just the outer ones.
        Unquote = Trim(s).Replace("""", "") ' possibly trim
    End Function

    Public Function Quote(s As String) As String
        ' Existing quotes are not stripped, so an already quoted value gets doubled quotes.
        Quote = """" & Trim(s) & """" ' possibly unquote and trim
    End Function

    Public Function is64bits() As Boolean
        ' Returns True if executed as a component of x64 (64-bit) AutoCAD. 
        ' Returns False if executed as a component of x86 (32-bit) AutoCAD. 
        If IntPtr.Size = 4 Then
            is64bits = False
        Else
            is64bits = True
        End If
    End Function

    ' Command posting works fine until AutoCAD 2008 64bit is used (bug 4495044), at that point the posted commands still execute, but do not show on the command line (good) and 
    ' they are echoed to the layout modal dialog (bad).  64bit AutoCAD 2009 fixed the bug.

    ''''''' Set up the API to handle AutoCAD Platform Neutral command posting. Sourced from code on theswamp.org'''''

#Region "Commands"

    Public Sub PostCommand(command As String)
        ' Failures, including a missing entry point, are passed on to the caller.
        NativeMethods.acedPostCommand64(command)
    End Sub

    Public Sub InvokeCommand(command As String)
        Try
            PostCommand(command)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    Public Sub SendStringToExecute(command As String, activate As Boolean, wrapUpInactiveDoc As Boolean, echoCommand As Boolean)
        Try
            doc.SendStringToExecute(command, activate, wrapUpInactiveDoc, echoCommand)
            UndockedSetFocusToDocument()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub
    Public Sub SendCancel_Command(Optional Count As Integer = 2)
        Try
            For I = 1 To Count
                ' Each Escape is queued and runs when AutoCAD is idle, not during this call.
                doc.SendStringToExecute(vbEscape, True, False, True)
            Next
            ed_WriteLineFeed()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub
    Public Sub SendDrawCommand(command As String, ObjectType As String)
        ' Without a pay-item layer nothing is sent, and isNotEMXEntity is set for the caller.
        If Not isPayItemLayerSet(True) Then isNotEMXEntity = True : Exit Sub
        ' The cancel is queued before the draw command so the command does not land in an active
        ' prompt. cObjectName is set before sending because the command runs later.
        SendCancel_Command()
        cObjectName = ObjectType
        Try
            doc.SendStringToExecute(command, True, False, True)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ' Return application and document focus to AutoCAD
    ' This fixes a timing issue with the ribbon on Windows 8.1
    Public Sub UndockedSetFocusToDocument()
        ' SetFocusToDwgView causes AutoCAD to lose focus if the palette set is docked.
        If ps.Dock.Equals(Autodesk.AutoCAD.Windows.DockSides.None) Then Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView()
    End Sub

    ' Add to 'The Swamp'. May be useful.
    Public Sub UndockedKeepFocus(Optional Keep As Boolean = True)
        ' Makes undocked PaletteSets more like floating windows.
        ' Does not work when PaletteSet is in autohide mode.
        If ps.Dock.Equals(Autodesk.AutoCAD.Windows.DockSides.None) Then ps.KeepFocus = Keep
    End Sub
    Public Function OpenFileCommand(fi As System.IO.FileInfo) As Boolean
        Try
            Dim psi = New ProcessStartInfo(fi.FullName) With {
                .UseShellExecute = True
            }
            Process.Start(psi)
            Return True
        Catch
            ' Falls back to Notepad when the shell open fails. If both fail the function returns
            ' False by default.
            Try
                Dim aProcess As New Process()
                With aProcess
                    Dim sFilePath As String = fi.FullName
                    .StartInfo.FileName = "notepad.exe"
                    .StartInfo.Arguments = sFilePath
                    .StartInfo.UseShellExecute = False
                    .StartInfo.WindowStyle = ProcessWindowStyle.Normal
                    .Start()
                End With
                Return True
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Catch
            End Try
        End Try
    End Function
    Public Function isSelectedPayitemList() As Boolean
        isSelectedPayitemList = False
        If frmMain.CheckBoxDrawWithCheckedPayItems.Checked Then isSelectedPayitemList = True
        ' True only when the checkbox is checked and at least one pay item is checked.
        If (frmMain.ListViewSelectedPayitems.Items.Count = 0) OrElse (frmMain.ListViewSelectedPayitems.CheckedItems.Count = 0) Then isSelectedPayitemList = False
    End Function
    Public Sub ed_WriteMessage(message As String)
        ed.WriteMessage("" & vbLf & message & vbLf & "")
        ' DoEvents lets the message show during long loops.
        System.Windows.Forms.Application.DoEvents()
    End Sub
    Public Sub ed_WriteLineFeed()
        ed.WriteMessage("" & vbLf & "")
        System.Windows.Forms.Application.DoEvents()
    End Sub
#End Region

    Private Class NativeMethods

        ''' <summary>
        ''' The entry point is the 64-bit mangled export, so this binding only resolves in a 64-bit
        ''' process.
        ''' </summary>
        <DllImport("accore.dll", EntryPoint:="?acedPostCommand@@YAHPEB_W@Z", CharSet:=CharSet.Auto, SetLastError:=True)>
        Public Shared Function acedPostCommand64(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strExpr As String) As Integer

        End Function

    End Class

End Module
End Namespace
