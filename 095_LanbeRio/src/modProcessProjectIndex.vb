' Loads the key-sheet index XML named in the window's TextBoxProjectIndexXML into KSD and writes a
' KeyShtIndx.txt into each recognised component's folder under the project directory. It then
' returns a text list of all component titles and sets one checkbox per discipline. On a critical
' load status it returns the collected error text instead and writes nothing.
Imports KeySheetIndexLib
Imports WeldaNia
Imports System.IO


Module modProcessProjectIndex

    ''' <summary>
    ''' Friend and module-level, so other code in the project sees the data from the latest load.
    ''' </summary>
    Friend KSD As New KeySheetIndexLib.KeysheetData

    Friend Function AccessProjectIndexData(ByVal Win1 As LanbeRio) As String

        ' The environment variable is joined directly to the project value below, so any path
        ' separator between them must already be present in one of them.
        Dim fPID = Environment.GetEnvironmentVariable("FDOTSS3_Projects")

        KSD = KSD.Read(Win1.TextBoxProjectIndexXML.Text)

        'Check for errors and/or warnings
        If Not KSD.Error.Status = ErrLevel.OK Then
            Dim s As String = ""
            ' Each pass appends to s, so every exception's text reaches the caller.
            For Each exc As KeySheetIndexLib.KeysheetData.ReturnStatus.SheetExceptions In KSD.Error.Exceptions
                s &= "Error: " & exc.Exception.Message & "Reason: " & exc.Message & vbLf
            Next
            If (KSD.Error.Status = ErrLevel.Critical) Then
                Return s
            End If
        End If

        Dim indx As String
        ' The title must match one of eight exact strings to pick a subfolder; any other keysheet
        ' is skipped without writing a file.
        For x As Integer = 0 To KSD.Keysheets.Length - 1
            With KSD.Keysheets(x)
                With .Component
                    If .Title = "Roadway Plans" Then
                        indx = fPID & LanbeRio.oTextBoxFpid3 & "\Roadway\KeyShtIndx.txt"
                    ElseIf .Title = "Signing and Pavement Marking Plans" Then
                        indx = fPID & LanbeRio.oTextBoxFpid3 & "\Signing\KeyShtIndx.txt"
                    ElseIf .Title = "Signalization Plans" Then
                        indx = fPID & LanbeRio.oTextBoxFpid3 & "\Signals\KeyShtIndx.txt"
                    ElseIf .Title = "Intelligent Transportation Systems Plans" Then
                        indx = fPID & LanbeRio.oTextBoxFpid3 & "\ITS\KeyShtIndx.txt"
                    ElseIf .Title = "Lighting Plans" Then
                        indx = fPID & LanbeRio.oTextBoxFpid3 & "\Lighting\KeyShtIndx.txt"
                    ElseIf .Title = "Landscape Plans" Then
                        indx = fPID & LanbeRio.oTextBoxFpid3 & "\Landscp\KeyShtIndx.txt"
                    ElseIf .Title = "Architectural Plans" Then
                        indx = fPID & LanbeRio.oTextBoxFpid3 & "\Arch\KeyShtIndx.txt"
                    ElseIf .Title = "Structures Plans" Then
                        indx = fPID & LanbeRio.oTextBoxFpid3 & "\Struct\KeyShtIndx.txt"
                    Else
                        Continue For
                    End If
                End With
                Dim FileNumber As Integer = FreeFile()               ' Get unused file number.

                ' Open file for output.
                FileOpen(1, indx, OpenMode.Output)
                Dim aLine As String
                ' Each sheet becomes one line with its number padded to 16 columns, then its
                ' description. Example: number "C-1" gives l = 13, so "C-1" plus 13 spaces
                ' precedes the description. A number of 16 or more characters is left unpadded.
                For y As Integer = 0 To KSD.Keysheets(x).Sheets.Length - 1
                    Dim q As String = Chr(34)
                    With KSD.Keysheets(x).Sheets(y)
                        Dim sn As String = "                "
                        Dim l As Integer = sn.Length - .Number.Length
                        aLine = .Number.PadRight(l + .Number.Length) & .Description
                        ' Sheets whose number starts with "DSR" are written as empty lines, so a
                        ' blank line keeps their place.
                        If .Number Like "DSR*" Then
                            aLine = ""
                        End If
                        ' WriteLine encloses each string in double quotes, which is why the file
                        ' is rewritten below.
                        WriteLine(1, aLine)
                    End With
                Next
                FileClose(1)
                ' The written text is read back, every double quote is stripped, and Print writes
                ' it again without adding quotes; quotes inside descriptions are removed as well.
                Dim text As String = My.Computer.FileSystem.ReadAllText(indx)
                text = Replace(text, Chr(34), "")
                FileOpen(1, indx, OpenMode.Output)
                Print(1, text)
                FileClose(1)
            End With
        Next

        Dim root As String = ""

        root &= "COMPONENTS OF CONTRACT SET" & vbLf & vbLf

        For Each oKeysheet As KeysheetData.Keysheet In KSD.Keysheets
            root &= oKeysheet.Component.Title & vbLf
        Next

        ' Each checkbox takes the result of inContractSet for a short keyword, not the full
        ' component title.
        Win1.Roadway.IsChecked = KSD.inContractSet("Roadway")
        Win1.Signing.IsChecked = KSD.inContractSet("Signing")
        Win1.Signalization.IsChecked = KSD.inContractSet("Signal")
        Win1.ITS.IsChecked = KSD.inContractSet("Intelligent")
        Win1.Lighting.IsChecked = KSD.inContractSet("Lighting")
        Win1.Landscape.IsChecked = KSD.inContractSet("Landscape")
        Win1.Architectural.IsChecked = KSD.inContractSet("Architectural")
        Win1.Structures.IsChecked = KSD.inContractSet("Structures")

        Return root
    End Function

    Friend Sub WriteProjectIndexData(ByVal Win1 As LanbeRio)
        ' A relative path, so Index.txt resolves against the process's current directory, and the
        ' StreamWriter replaces any existing file.
        Dim fi As New IO.FileInfo("Index.txt")


        Dim Output() As String
        Using tw As StreamWriter = New StreamWriter(fi.FullName)
            Try
                For Each str As String In Output
                    tw.WriteLine(str)
                Next
            Catch ex As Exception
                ' Rethrown with its original stack trace; the Using block still disposes the
                ' writer.
                Throw
            End Try
        End Using

    End Sub


End Module
