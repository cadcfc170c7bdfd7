' Stores three pay-item dialog values as an XML file in the user's application-data folder, under
' a subfolder named from the company, product and version. SaveSettings serializes the whole
' instance. LoadSettings deserializes a separate instance and copies its three values into this
' one, so callers load into an object they already hold. Both methods build the same path on their
' own, so changing one path without the other breaks the round trip.
Imports System.IO
Imports System.Xml.Serialization

Public Class AppSettings

    Public Property PayItemDialogWidth As Double

    Public Property PayItemDialogHeight As Double

    Public Property PayItemDialogLocation As Double


    ''' <summary>
    ''' Save settings to disk as XML
    ''' </summary>
    ''' <returns></returns>
    Public Function SaveSettings() As Boolean
        Dim writer As StreamWriter = Nothing
        Dim serializer As XmlSerializer = Nothing

        Try
            serializer = New XmlSerializer(GetType(AppSettings))
            ' The version is part of the folder, so a new version starts with no saved file.
            Dim strFilePath As String = $"{Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)}\{My.Application.Info.CompanyName}\{My.Application.Info.ProductName}\{My.Application.Info.Version}"

            If Not Directory.Exists(strFilePath) Then Directory.CreateDirectory(strFilePath)

            ' Passing False overwrites any existing file instead of appending to it.
            writer = New StreamWriter($"{strFilePath}\{My.Application.Info.ProductName}.config", False)
            serializer.Serialize(writer, Me)
            Return True
        Catch ex As Exception
            ' Errors are rethrown, so this returns True or throws and never returns False.
            Throw
        Finally
            ' Closing in Finally releases the file handle even when serialization throws.
            If writer IsNot Nothing Then writer.Close()
        End Try

    End Function

    ''' <summary>
    ''' Load settings from disk (XML)
    ''' </summary>
    ''' <returns></returns>
    Public Function LoadSettings() As Boolean
        Dim fileReader As FileStream = Nothing
        Dim loadedSettings As AppSettings = Nothing
        Dim serializer As XmlSerializer = Nothing
        Dim fileInfo As FileInfo = Nothing
        Try
            serializer = New XmlSerializer(GetType(AppSettings))
            fileInfo = New FileInfo($"{Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)}\{My.Application.Info.CompanyName}\{My.Application.Info.ProductName}\{My.Application.Info.Version}\{My.Application.Info.ProductName}.config")

            If fileInfo.Exists Then
                fileReader = fileInfo.OpenRead()
                loadedSettings = CType(serializer.Deserialize(fileReader), AppSettings)
                _PayItemDialogWidth = loadedSettings.PayItemDialogWidth
                _PayItemDialogHeight = loadedSettings.PayItemDialogHeight
                _PayItemDialogLocation = loadedSettings.PayItemDialogLocation
                Return True
            End If
        Catch ex As Exception
            Throw
        Finally
            If fileReader IsNot Nothing Then fileReader.Close()
        End Try

        ' Reached only when no file exists, leaving the current values unchanged.
        Return False
    End Function

End Class
