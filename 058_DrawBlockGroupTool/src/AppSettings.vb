' Stores three dialog measurements as XML in a per-user config file under the application data
' folder, inside a folder chain of company name, product name and version. SaveSettings serializes
' this whole instance. LoadSettings deserializes a separate instance and copies its three values
' into this one, so callers keep their own object. Both methods build the same path, so a new
' version number reads and writes a different folder.
Imports System.IO
Imports System.Xml.Serialization

Public Class AppSettings
    ' ReSharper disable once InconsistentNaming
    Private _payItemDialogWidth As Double
    ' ReSharper disable once InconsistentNaming
    Private _payItemDialogHeight As Double
    ' ReSharper disable once InconsistentNaming
    Private _payItemDialogLocation As Double

    ''' <summary>
    ''' XmlSerializer needs this public parameterless constructor to create instances during
    ''' deserialization.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Property PayItemDialogWidth() As Double
        Get
            Return Me._payItemDialogWidth
        End Get
        Set(ByVal value As Double)
            Me._payItemDialogWidth = value
        End Set
    End Property

    Public Property PayItemDialogHeight() As Double
        Get
            Return Me._payItemDialogHeight
        End Get
        Set(ByVal value As Double)
            Me._payItemDialogHeight = value
        End Set
    End Property

    Public Property PayItemDialogLocation() As Double
        Get
            Return _payItemDialogLocation
        End Get
        Set(value As Double)
            _payItemDialogLocation = value
        End Set
    End Property

    Public Function SaveSettings() As Boolean
        Dim writer As StreamWriter = Nothing
        Dim x As XmlSerializer = Nothing
        Try
            x = New XmlSerializer(GetType(AppSettings))
            ' The version folder keeps each version's settings separate, and the directory is
            ' created on first save.
            Dim directoryPath As String = String.Format("{0}\{1}\{2}\{3}", Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), My.Application.Info.CompanyName, My.Application.Info.ProductName, My.Application.Info.Version)
            If Not Directory.Exists(directoryPath) Then
                Directory.CreateDirectory(directoryPath)
            End If
            ' Passing False to append replaces any existing file rather than adding to it.
            writer = New StreamWriter(String.Format("{0}\{1}.config", directoryPath, My.Application.Info.ProductName), False)
            x.Serialize(writer, Me)
            Return True
        Catch ex As Exception
            ' The exception is rethrown to the caller, and the Finally block still closes the
            ' writer.
            Throw
        Finally
            If writer IsNot Nothing Then writer.Close()
        End Try
    End Function

    Public Function LoadSettings() As Boolean
        Dim x As XmlSerializer = Nothing
        Dim fileStream As FileStream = Nothing
        Dim appSettings As AppSettings = Nothing
        Try
            x = New XmlSerializer(GetType(AppSettings))
            ' This path must stay identical to the one SaveSettings writes, or saved values will
            ' never be found.
            Dim file As New FileInfo(String.Format("{0}\{1}\{2}\{3}\{4}.config", Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), My.Application.Info.CompanyName, My.Application.Info.ProductName, My.Application.Info.Version, My.Application.Info.ProductName))
            ' When no file exists, execution falls through and the function returns False with the
            ' fields unchanged.
            If file.Exists Then
                fileStream = file.OpenRead()
                appSettings = CType(x.Deserialize(fileStream), AppSettings)
                Me._payItemDialogWidth = appSettings.PayItemDialogWidth
                Me._payItemDialogHeight = appSettings.PayItemDialogHeight
                Me._payItemDialogLocation = appSettings.PayItemDialogLocation
                Return True
            End If
        Catch ex As Exception
            Throw
        Finally
            If fileStream IsNot Nothing Then fileStream.Close()
        End Try
    End Function
End Class
