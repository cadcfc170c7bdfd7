' Holds shared helpers for the EntityManager plug-in: string cleanup for settings paths and pay
' item descriptions, number and code-letter checks, entity highlighting, registered application
' setup, and several ways of sending commands to the AutoCAD editor. Most members catch
' exceptions, log them through Main.Log and then return their input or a default, so callers keep
' going after a failure. The editor and document helpers work through the shared doc, ed, ps and
' frmMain objects. HighLight keeps the last highlighted id between calls, so each call clears the
' previous highlight before setting a new one. Option Compare Text makes String comparisons in
' this module case-insensitive.
Option Compare Text
#Region "Imports"
Imports System.IO
Imports AcApp = Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.EditorInput
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.Windows

#End Region

Namespace EntityManager
Module moduleUtilities

    ''' <summary>
    ''' Trims the input, optionally uppercases it, then keeps only characters for which
    ''' Char.IsLetterOrDigit is true. For example, "  ab-1 c" becomes "AB1C". If an exception
    ''' occurs, the input is returned unchanged.
    ''' </summary>
    Public Function ToAlphaNumeric(Value As String, Optional ToUpper As Boolean = True)
        Try
            Dim AllowedChars() As Char
            If ToUpper Then
                AllowedChars = Trim(Value).ToUpper.ToCharArray()
            Else
                AllowedChars = Trim(Value).ToCharArray()
            End If
            ' Starts as Nothing, so input with no letters or digits returns Nothing rather than an
            ' empty string.
            Dim result As String = Nothing
            For Each c As Char In AllowedChars
                If Char.IsLetterOrDigit(c) Then
                    result += c
                End If
            Next
            Return result
        Catch ex As System.Exception
        End Try
        Return Value
    End Function

    ''' <summary>
    ''' Turns a settings line into a path in two steps. First it drops any text after "#", then it
    ''' expands one leading [NAME] token into the value of that environment variable. For example,
    ''' "[TEMP]EM\x.ini # note" is cut to "[TEMP]EM\x.ini", NAME becomes "TEMP" and the rest is
    ''' "EM\x.ini". The result is the TEMP value with a backslash added, followed by "EM\x.ini".
    ''' </summary>
    Public Function GetSettingVariablePath(ByVal inPath As String) As String

        Dim result As String = Trim(inPath)
        Try
            ' Blank input, and a line that is only a comment (caught below), both yield an empty
            ' string.
            If Len(result) = 0 Then Return ""
            Dim idx As Integer = InStr(result, "#")
            If idx > 0 Then
                result = Trim(Left(result, idx - 1))
            End If
            If result = "" Then Return ""
            Dim i1 As Integer = InStr(result, "[")
            If i1 > 0 Then
                Dim i2 As Integer = InStr(result, "]")
                ' Takes the text between the brackets. For "[TEMP]EM", i1 is 1 and i2 is 6, so
                ' this reads 4 characters from position 2. If there is no "]", the length is
                ' negative and Mid throws. The exception is logged, and the comment-stripped text
                ' is returned.
                Dim var As String = Mid(result, i1 + 1, i2 - (i1 + 1))
                Dim [rem] As String = Mid(result, i2 + 1)
                ' An undefined variable gives Nothing here, and AppendSlash turns that into an
                ' empty string, so only the remainder is kept.
                Dim var_path = Environment.GetEnvironmentVariable(var)
                result = Path.Combine(AppendSlash(var_path), [rem])
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
        Return result

    End Function

    ''' <summary>
    ''' Trims the path and ensures it ends in one backslash. For example, "C:\Temp" becomes
    ''' "C:\Temp\", while an empty value stays empty.
    ''' </summary>
    Public Function AppendSlash(ByVal fs As String) As String

        AppendSlash = Trim(fs)
        If AppendSlash Is Nothing Then Return AppendSlash
        If AppendSlash.Length = 0 Then Return AppendSlash
        If Mid(AppendSlash, AppendSlash.Length, 1) = "\" Then Return AppendSlash
        AppendSlash = AppendSlash & "\"
    End Function

    ''' <summary>
    ''' Splits on the delimiter and folds every piece after the first back into values(1), rejoined
    ''' with "=". For "Key=a=b", index 1 therefore returns "a=b" and index 0 returns "Key". An index
    ''' past the end returns the whole input string.
    ''' </summary>
    Public Function getValueByIndex(ByVal _string As String, ByVal _index As Integer, Optional ByVal _delimeter As String = "=") As String
        Try
            Dim values As String() = Split(_string, _delimeter)
            If values.Length > 2 Then
                For i As Integer = 2 To values.Length - 1
                    values(1) &= "=" & values(i)
                Next
            End If
            If values.Length > _index Then Return values(_index)
            Return _string
        Catch ex As Exception
        End Try
        Return _string
    End Function

    ''' <summary>
    ''' Collapses runs of spaces into single spaces and trims the ends, so "  a   b " becomes "a b".
    ''' The ByRef argument is not changed.
    ''' </summary>
    Public Function Compress(ByRef s1 As String) As String

        Dim result As String = ""
        Try
            Dim sa As String() = Split(s1, " ")
            For Each x As String In sa
                If x = "" Then Continue For
                result &= (x & " ")
            Next
            Return Trim(result)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
        Return s1
    End Function
    ''' <summary>
    ''' Normalises spacing around parentheses, then strips one pair of enclosing double quotes. The
    ''' result is written back through the ByRef argument and also returned. For example,
    ''' "Pipe(12in)" becomes "Pipe (12in)". Empty input makes result.Chars(0) throw, which is
    ''' logged, and the argument is left unchanged.
    ''' </summary>
    Public Function CleanupPayitemDescription(ByRef s1 As String) As String
        Try
            Dim c As Char = Chr(0)
            Dim result As String = ""
            Dim s2 As String = ""
            ' The first pass puts a space before each "(" and after each ")" so that parentheses
            ' separate words when split.
            For Each c In s1
                Select Case c
                    Case "("
                        s2 &= (" " & c)
                    Case ")"
                        s2 &= (c & " ")
                    Case Else
                        s2 &= c
                End Select
            Next c
            Dim sa As String() = Split(s2, " ")
            For Each x As String In sa
                If x = "" Then Continue For
                ' Each token is joined according to its last character. A token ending in "(" gets
                ' no trailing space, so the next word attaches to it, and other tokens get one
                ' trailing space.
                c = x.Chars(x.Length - 1)
                Select Case c
                    Case "("
                        result &= x
                    Case ")"
                        result = LTrim(result) & x & " "
                    Case Else
                        result &= (x & " ")
                End Select
            Next
            result = result.Trim
            c = result.Chars(0)
            ' The trailing quote is removed only when a leading quote was found first.
            If c = """"c Then
                result = result.Substring(1)
                c = result.Chars(result.Length - 1)
                If c = """"c Then
                    result = result.Substring(0, result.Length - 1)
                End If
            End If

            s1 = Trim(result)

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
        Return s1
    End Function

    ''' <summary>
    ''' Appends to the first description, in parentheses, the words of the second that are not
    ''' already in the first. For example, "PIPE 12 IN" and "PIPE CONCRETE" give "PIPE 12 IN
    ''' (CONCRETE)". If an exception occurs, both descriptions are joined unfiltered in the same
    ''' format.
    ''' </summary>
    Public Function MergeDescriptions(inDescription1 As String, inDescription2 As String) As String

        Dim cleanDescription1 As String
        Dim cleanDescription2 As String
        Dim result As String

        Try
            ' Parentheses become commas, so bracketed words compare equal to bare words once the
            ' commas are removed for the key.
            cleanDescription1 = Trim(inDescription1.Replace("(", ",").Replace(")", ","))
            cleanDescription2 = Trim(inDescription2.Replace("(", ",").Replace(")", ","))

            Dim values1 As String() = Split(cleanDescription1, " ")
            Dim keys As New Collection
            For Each key In values1
                Dim t1 As String = key.Replace(",", "")
                ' Collection.Add throws on a duplicate key, so repeated words are skipped.
                ' Collection keys also match regardless of case.
                If keys.Contains(t1) Then Continue For
                keys.Add(key, t1)
            Next

            result = inDescription1 & " ("
            Dim values2 As String() = Split(cleanDescription2, " ")
            For Each val In values2
                Dim t1 As String = val.Replace(",", "")
                If keys.Contains(t1) Then Continue For
                result &= val & " "

            Next
            ' Tidies up the doubled and trailing commas left over from the parenthesis replacement
            ' before returning.
            Return (Trim(result) & ")").Replace(",,", ",").Replace(",)", ")")
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
        Return inDescription1 & " (" & inDescription2 & ")"

    End Function

    Public Function isNotNumber(value As String) As Boolean
        Return isNumber(value) = False
    End Function

    ''' <summary>
    ''' Removes spaces, hyphens and periods, then requires every remaining character to be a digit.
    ''' "1-2.3" is true and "12a" is false. Empty or all-punctuation input is true, because the loop
    ''' never runs.
    ''' </summary>
    Public Function isNumber(value As String) As Boolean
        Dim value1 As String = Trim(value).Replace(" ", "").Replace("-", "").Replace(".", "")
        For i As Integer = 0 To value1.Length - 1
            If Char.IsDigit(value1(i)) Then
                Continue For
            Else
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Returns an empty string unless the second character is a digit. Otherwise it keeps only
    ''' hyphens, spaces, digits and the letters a to d in either case. For example, "A1-b x9"
    ''' becomes "A1-b 9".
    ''' </summary>
    Public Function RemoveNonCodeLetters(ByVal inText As String) As String
        Dim CodeLetters As String = ""
        If inText = "" Then Return CodeLetters
        If inText.Length < 2 OrElse Char.IsDigit(inText.Chars(1)) = False Then Return CodeLetters
        For Each t In inText
            If t = "-" OrElse t = " " OrElse ((t >= "0") And (t <= "9")) OrElse ((t >= "a") And (t <= "d")) OrElse ((t >= "A") And (t <= "D")) Then
                CodeLetters &= t
                Continue For
            End If
        Next
        Return CodeLetters
    End Function

    ''' <summary>
    ''' Pauses for the user by asking for an entity pick. Enter is allowed (AllowNone) and a pick
    ''' also counts as continuing. Only Escape, which reports Cancel, returns False. Exceptions are
    ''' logged and the method returns True.
    ''' </summary>
    Public Function GetAnyInput(Optional ByVal _message As String = "Enter to continue: ") As Boolean
        Try
            Dim peo As New PromptEntityOptions(vbLf & _message)
            peo.SetRejectMessage(vbLf & "Press Escape to exit: ")
            peo.AllowNone = True
            ' Getting entity at point
            Dim per As PromptEntityResult = ed.GetEntity(peo)
            ' Can be used to check if the returned status is None
            If per.Status = PromptStatus.Cancel Then Return False
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Passing a null id clears the previous highlight without highlighting anything new.
    ''' </summary>
    Public Sub Unhighlight()
        HighLight(Nothing)
    End Sub
    Private Sub HighLight()
        HighLight(CurrentObjectId)
    End Sub
    Public Sub HighLight(ByVal _objectId As ObjectId)
        ' Static, so it keeps the last highlighted id across calls and lets the next call
        ' unhighlight it.
        Static old_id As ObjectId
        Try
            doc.TransactionManager.FlushGraphics()
            ' The document is locked so that opening entities for write is allowed from outside a
            ' command context, such as a palette.
            Using dl As DocumentLock = doc.LockDocument()
                Using tr As Transaction = doc.TransactionManager.StartOpenCloseTransaction
                    Dim acEnt As Entity
                    ' An erased entity is skipped, because opening it would throw.
                    If old_id <> Nothing AndAlso Not old_id.IsErased Then
                        acEnt = tr.GetObject(old_id, OpenMode.ForWrite)
                        acEnt.Unhighlight()
                    End If
                    If _objectId <> Nothing Then
                        acEnt = tr.GetObject(_objectId, OpenMode.ForWrite)
                        If IsDBNull(acEnt) = False Then
                            acEnt.Highlight()
                            old_id = _objectId
                        End If
                    End If
                    ' Any exception in this method is swallowed silently, so a failed highlight
                    ' leaves the display as it was.
                    tr.Commit()
                End Using
            End Using
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Makes sure each listed registered application name exists in the drawing's RegAppTable. The
    ''' table is opened for read and upgraded to write only when a name is missing. The caller owns
    ''' the transaction and must commit it for the new records to persist.
    ''' </summary>
    Public Sub AddRegAppTableRecord(tr As Transaction, doc As Document)

        Try
            Dim acRegAppTbl As RegAppTable
            acRegAppTbl = tr.GetObject(doc.Database.RegAppTableId,
                                       OpenMode.ForRead)

            Dim regAppNames As String() =
                New String() {"ACAD", "GradientColor1ACI", "GradientColor2ACI", "ZalroRa", "AeccUiQTOEntityPayItemData", "AeccUiQTOPayItemFormulaParameters"}
            For Each regAppName As String In regAppNames
                If Not acRegAppTbl.Has(regAppName) Then
                    If Not acRegAppTbl.IsWriteEnabled Then acRegAppTbl.UpgradeOpen()
                    Dim acRegAppTblRec As New RegAppTableRecord
                    acRegAppTblRec.Name = regAppName
                    acRegAppTbl.Add(acRegAppTblRec)
                    ' Registers each new record with the transaction so that it is committed or
                    ' disposed with it.
                    tr.AddNewlyCreatedDBObject(acRegAppTblRec, True)
                End If
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Trims the path and removes one trailing backslash, so "C:\Temp\" becomes "C:\Temp". Only a
    ''' single backslash is removed.
    ''' </summary>
    Public Function StripSlash(ByVal fs As String) As String
        StripSlash = Trim(fs)
        If StripSlash.Length > 0 AndAlso Mid(StripSlash, StripSlash.Length, 1) = "\" Then
            StripSlash = Mid(StripSlash, 1, StripSlash.Length - 1)
        End If
    End Function

    Public Function Unquote(s As String) As String

        ' Removes every double quote in the string, not just those at the ends.
        Return Trim(s).Replace("""", "")

    End Function

    Public Function Quote(s As String) As String

        ' Trims the text, then wraps it in double quotes, for use as an AutoLISP string argument.
        Return """" & Trim(s) & """"

    End Function

    Public Function is64bits() As Boolean

        ' IntPtr.Size is 4 in a 32-bit process and 8 in a 64-bit one.
        If IntPtr.Size = 4 Then
            Return False     ' 32-bit version
        Else
            Return True      ' 64-bit version
        End If

    End Function

    ''' <summary>
    ''' Declares the native acedPostCommand export of accore.dll by its decorated entry point name.
    ''' The string is marshalled by reference.
    ''' </summary>
    Private Class NativeMethods
        <DllImport("accore.dll",
                       CharSet:=CharSet.Auto, EntryPoint:="?acedPostCommand@@YAHPEB_W@Z",
                       SetLastError:=True)>
        Public Shared Function acedPostCommand64(
                         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strExpr As String) _
                         As Integer
        End Function

    End Class

    Public Sub PostCommand(ByVal command As String)
        ' Failures, including a missing entry point, are passed on to the caller.
        NativeMethods.acedPostCommand64(command)
    End Sub

    ''' <summary>
    ''' Same as PostCommand, except that failures are logged instead of thrown.
    ''' </summary>
    Public Sub InvokeCommand(ByVal command As String)
        Try
            PostCommand(command)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
    End Sub

    Public Sub SendStringToExecute(command As String, activate As Boolean, wrapUpInactiveDoc As Boolean, echoCommand As Boolean)
        Try
            ' The string is queued for AutoCAD to run when the document is ready, so this call
            ' returns before the command has run.
            doc.SendStringToExecute(command, activate, wrapUpInactiveDoc, echoCommand)
            UndockedSetFocusToDocument()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Queues Count Escape characters, two by default, to back out of an active command and any
    ''' nested prompt. It then writes a line feed to the command line.
    ''' </summary>
    Public Sub SendCancel_Command(Optional Count As Integer = 2)

        Try
            '
            ' Dispatch a couple of "Escape" characters ...
            '
            For i As Integer = 1 To Count
                doc.SendStringToExecute(ChrW(27), True, False, True)
            Next
            ed_WriteLineFeed()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Sends a command through COM to the running AutoCAD instance registered under the given
    ''' ProgID, as an AutoLISP expression. For example, "LINE" and "0,0" become (command "LINE"
    ''' "0,0"). cObjectName is set before the attempt, and any failure is shown in a message box
    ''' rather than logged.
    ''' </summary>
    Public Sub BetterSendCommand(ByVal command As String, ByVal parameter As String, ByVal ObjectType As String)
        cObjectName = ObjectType

        Dim progId As String = "AutoCAD.Application.22"
        Try
            ' Linking the Active Document
            Dim acadApp As Autodesk.AutoCAD.Interop.AcadDocument = TryCast(Marshal.GetActiveObject(progId), Autodesk.AutoCAD.Interop.AcadApplication).ActiveDocument
            Dim cmd As String = "(command " & Quote(command) & " " & Quote(parameter) & ") "
            ' Running the command
            acadApp.SendCommand(cmd)
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("Error: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Runs only when isPayItemLayerSet(True) succeeds. Otherwise it sets isNotEMXEntity and
    ''' returns. It cancels any running command with two Escapes and records the object type in
    ''' cObjectName before queuing the draw command.
    ''' </summary>
    Public Sub SendDrawCommand(command As String, ObjectType As String)

        If isPayItemLayerSet(True) = False Then
            isNotEMXEntity = True
            Return
        End If
        SendCancel_Command(2)

        cObjectName = ObjectType
        Try
            doc.SendStringToExecute(command, True, False, True)

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves focus to the drawing view only while the palette set is floating (not docked).
    ''' </summary>
    Public Sub UndockedSetFocusToDocument()
        If ps.Dock.Equals(Autodesk.AutoCAD.Windows.DockSides.None) Then
            Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView()
        End If
    End Sub
    ''' <summary>
    ''' Changes whether the palette set keeps focus, and only while it is floating.
    ''' </summary>
    Public Sub UndockedKeepFocus(Optional ByVal Keep As Boolean = True)
        If ps.Dock.Equals(Autodesk.AutoCAD.Windows.DockSides.None) Then
            ps.KeepFocus = Keep
        End If
    End Sub

    ''' <summary>
    ''' Opens the file with the program associated with it. If that throws, Notepad is started with
    ''' the path as its argument instead. Returns False only when both attempts fail.
    ''' </summary>
    Public Function OpenFileCommand(fi As FileInfo) As Boolean
        Try
            Dim processStartInfo As New ProcessStartInfo(fi.FullName)
            processStartInfo.UseShellExecute = True
            Process.Start(processStartInfo)
            Return True
        Catch ex As Exception
            Try
                Dim OtherProcess As New Process
                Dim logFile As String = fi.FullName
                OtherProcess.StartInfo.FileName = "notepad.exe"
                OtherProcess.StartInfo.Arguments = logFile
                OtherProcess.StartInfo.UseShellExecute = False
                OtherProcess.StartInfo.WindowStyle = ProcessWindowStyle.Normal
                OtherProcess.Start()
                Return True
            Catch tex As Autodesk.AutoCAD.Runtime.Exception
            Catch tex As Exception
            End Try
        End Try
        Return False

    End Function

    Public Function isSelectedPayitemList() As Boolean

        '
        ' Check if any checked payitems are coming from a seleected list ...
        '
        isSelectedPayitemList = False
        ' The result is True only when the check box is ticked and the list has at least one
        ' checked item.
        If frmMain.CheckBoxDrawWithCheckedPayItems.Checked = True Then
            isSelectedPayitemList = True
        End If
        If frmMain.ListViewSelectedPayitems.Items.Count = 0 OrElse
            frmMain.ListViewSelectedPayitems.CheckedItems.Count = 0 Then
            isSelectedPayitemList = False
        End If

    End Function
    Public Sub ed_WriteMessage(ByVal message As String)
        ' Wraps the message in line feeds, then pumps pending window messages so the text shows
        ' before lengthy work continues.
        ed.WriteMessage(vbLf & message & vbLf)
        Windows.Forms.Application.DoEvents()
    End Sub

    Public Sub ed_WriteLineFeed()
        ed.WriteMessage(vbLf)
        Windows.Forms.Application.DoEvents()
    End Sub

End Module
End Namespace
