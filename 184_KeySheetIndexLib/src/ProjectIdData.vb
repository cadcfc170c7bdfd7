''' <summary>
''' Loads project identification data through the WeldaNia utilities and formats parts of it as
''' text, recording load failures in Error rather than throwing them. Id is Nothing until Read runs,
''' so Fin and Date need a prior Read.
''' </summary>
Public Class ProjectIdData
    Private _error As New KeysheetData.ReturnStatus
    Private _id As WeldaNia.ProjectIdXMLData
    Public Property [Error]() As KeysheetData.ReturnStatus
        Get
            Return _error
        End Get
        Set(ByVal value As KeysheetData.ReturnStatus)
            _error = value
        End Set
    End Property
    Public Property Id() As WeldaNia.ProjectIdXMLData
        Get
            Return _id
        End Get
        Set(ByVal value As WeldaNia.ProjectIdXMLData)
            _id = value
        End Set
    End Property
    Public ReadOnly Property Fin() As String
        Get
            ' PhaseGroup and PhaseType are joined without a dash, for example A, B, C, D, E gives
            ' "A-B-CD-E".
            Return Id.Identification.Financial.Item & "-" & _
                   Id.Identification.Financial.Segment & "-" & _
                   Id.Identification.Financial.PhaseGroup & _
                   Id.Identification.Financial.PhaseType & "-" & _
                   Id.Identification.Financial.Sequence
        End Get
    End Property
    Public Function [Date]() As String
        Return Id.Identification.Contract.Date.Month & "/" & _
               Id.Identification.Contract.Date.Day & "/" & _
               Id.Identification.Contract.Date.Year
    End Function
    Public Function Read(ByVal ProjectId_XML As String) As ProjectIdData
        Try
            ' If the load below throws, Id is left as this empty instance rather than Nothing.
            Id = New WeldaNia.ProjectIdXMLData
            Id = WeldaNia.ProjectIdXMLUtilities.LoadProjectIdXMLFile(ProjectId_XML)
        Catch ex As Exception
            [Error].Status = ErrLevel.Critical
            [Error].AddExceptions(ex, "Failed to deserialize index data.")
            Return Me
        End Try
        Return Me
    End Function
End Class
