' Holds the settings for an upstream, a center and a downstream block and persists them as XML.
' Each block has an offset, and the upstream and downstream blocks also have a checked flag, a
' spacing and a placement string. Save writes the current instance to a file the user chooses, and
' Open reads such a file back into a new Pattern with the same XmlSerializer type.
Imports System.IO
Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports DrawBlockGroupToolCore.DataObject

<Serializable>
Public Class Pattern

    Public Property UpstreamBlock As Block
    Public Property UpstreamChecked As Boolean
    Public Property UpstreamOffset As Double
    Public Property UpstreamSpacing As Double
    Public Property UpstreamPlacement As String
    Public Property CenterBlock As Block
    Public Property CenterOffset As Double
    Public Property DownstreamBlock As Block
    Public Property DownstreamChecked As Boolean
    Public Property DownstreamOffset As Double
    Public Property DownstreamSpacing As Double
    Public Property DownstreamPlacement As String

    Public Function Save() As Boolean

        Dim blnSave As Boolean = False

        Try

            'Create and display the save file dialog. 
            Dim saveFileDialog As New SaveFileDialog()
            Dim result As DialogResult
            saveFileDialog.Filter = "xml files (*.xml)|*.xml"
            saveFileDialog.RestoreDirectory = True

            ' Any result other than OK leaves blnSave False, and no file is written.
            result = saveFileDialog.ShowDialog()

            'If user clicks OK then save the file
            If result = DialogResult.OK Then

                ' StreamWriter replaces the contents of an existing file at the chosen path.
                Using writer As New StreamWriter(saveFileDialog.FileName)

                    Dim xmlSerializer As New XmlSerializer(GetType(Pattern))
                    xmlSerializer.Serialize(writer, Me)

                End Using

                blnSave = True

            End If

            Return blnSave

        Catch ex As Exception
            ' Throw rethrows the same exception and keeps its original stack trace.
            Throw
        End Try

    End Function

    Public Shared Function Open() As Pattern

        Try

            'Create new open file dialog
            Dim dlgOpen As New OpenFileDialog
            If dlgOpen.ShowDialog = DialogResult.OK Then
                Dim fInfo As New FileInfo(dlgOpen.FileName)
                ' Open returns Nothing on cancel or when the file no longer exists. Malformed XML
                ' makes Deserialize throw, and that exception is rethrown to the caller.
                If fInfo.Exists Then
                    Using reader As FileStream = File.OpenRead(dlgOpen.FileName)
                        Dim xmlSerializer = New XmlSerializer(GetType(Pattern))
                        Return TryCast(xmlSerializer.Deserialize(reader), Pattern)
                    End Using
                End If
                Return Nothing
            End If
            Return Nothing

        Catch ex As Exception
            Throw
        End Try

    End Function


End Class
