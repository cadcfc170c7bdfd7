' Holds one drawing sheet's settings as plain properties: DGN and PS file names, two Fence
' regions, and the sheet number, revision, description, sequence, obsolete, model and plot values.
' Most setters store their value unchanged. Description trims its input, and Obsolete and Plot
' return lowercase text. QuailifyPSFilename places the PS file in an eng_data folder beside the
' DGN file.
Imports System.IO
Public Class Sheet

    Private mvarDGNFileName As String 'local copy
    Private mvarPSFileName As String 'local copy
    Private mvarFence As Fence 'local copy
    Private mvarStatePlane As Fence
    Private mvarSheetNo As String 'local copy
    Private mvarDescription As String 'local copy
    Private mvarSequence As Integer 'local copy
    Private mvarObsolete As String 'local copy
    Private mvarModel As String 'local copy
    Private mvarPlot As String 'local copy
    Private mvarRevision As String 'local copy


    Public Property DGNFileName() As String
        Get
            Return mvarDGNFileName
        End Get
        Set(ByVal Value As String)
            mvarDGNFileName = Value
        End Set
    End Property

    Public Property PSFileName() As String
        Get
            PSFileName = mvarPSFileName
        End Get
        Set(ByVal Value As String)
            mvarPSFileName = Value
        End Set
    End Property

    Public Property Fence() As Fence
        Get
            Fence = mvarFence
        End Get
        Set(ByVal Value As Fence)
            mvarFence = Value
        End Set
    End Property

    Public Property StatePlane() As Fence
        Get
            StatePlane = mvarStatePlane
        End Get
        Set(ByVal Value As Fence)
            mvarStatePlane = Value
        End Set
    End Property
    Public Property SheetNo() As String
        Get
            SheetNo = mvarSheetNo
        End Get
        Set(ByVal Value As String)
            mvarSheetNo = Value
        End Set
    End Property

    Public Property Revision() As String
        Get
            Revision = mvarRevision
        End Get
        Set(ByVal Value As String)
            mvarRevision = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Description = mvarDescription
        End Get
        Set(ByVal Value As String)
            ' Blank or all-space text is stored as Nothing and other text is trimmed. A Nothing
            ' value throws in Trim, and the catch stores it unchanged.
            Try
                If Value.Trim() = "" Then
                    mvarDescription = Nothing
                Else
                    mvarDescription = Value.Trim()
                End If

            Catch
                mvarDescription = Value
            End Try

        End Set
    End Property

    Public Property Obsolete() As String
        Get
            ' Returned lowercased, so comparisons against lowercase text ignore the stored case;
            ' it must be set before reading, since ToLower on Nothing throws.
            Obsolete = mvarObsolete.ToLower
        End Get
        Set(ByVal Value As String)
            ' Used during Put property assignment.
            ' Assigns a value to the property.
            mvarObsolete = Value
        End Set
    End Property
    Public Property Sequence() As Integer
        Get
            ' Used when retrieving value of a property, on the right
            ' side of an assignment.
            Sequence = mvarSequence
        End Get
        Set(ByVal Value As Integer)
            mvarSequence = Value
        End Set
    End Property
    Public Property Model() As String
        Get
            Model = mvarModel
        End Get
        Set(ByVal Value As String)
            mvarModel = Value
        End Set
    End Property

    Public Property Plot() As String
        Get
            ' Same as Obsolete: returned lowercased, and it must be set before reading.
            Plot = mvarPlot.ToLower
        End Get
        Set(ByVal Value As String)
            mvarPlot = Value
        End Set
    End Property

    ''' <summary>
    ''' DGNFileName "C:\P\a.dgn" with PSFileName "a.ps" gives "C:\P\eng_data\a.ps". When DGNFileName
    ''' is Nothing or not a valid path, FileInfo throws and the bare PS name is returned.
    ''' </summary>
    Public Function QuailifyPSFilename() As String
        Try

            Dim fi As New FileInfo(Me.DGNFileName)
            Return fi.DirectoryName + "\eng_data\" + Me.PSFileName
        Catch ex As Exception
            Return Me.PSFileName
        End Try

    End Function
End Class
