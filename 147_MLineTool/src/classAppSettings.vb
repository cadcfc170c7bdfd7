' Holds three dialog size and position values and persists them as XML through XmlSerializer.
' SaveSettings writes the whole object to a .config file named after the product. The file sits in
' an application-data folder built from company, product and version. LoadSettings rebuilds the
' same path and copies the three values into the current instance. Because the folder includes the
' version, settings saved under one version are not found by another.
Imports Autodesk.AutoCAD.Runtime
Imports System.IO
Imports System.Xml.Serialization
Imports Exception = System.Exception
Public Class classAppSettings
    Private _payItemDialogWidth As Double
    Private _payItemDialogHeight As Double
    ''' <summary>
    ''' Stored as a single Double, like the width and height, so it holds one number rather than a
    ''' point.
    ''' </summary>
    Private _payItemDialogLocation As Double

    Public Property PayItemDialogWidth() As Double
        Get
            Return _payItemDialogWidth
        End Get
        Set(ByVal value As Double)
            _payItemDialogWidth = value
        End Set
    End Property

    Public Property PayItemDialogHeight() As Double
        Get
            Return _payItemDialogHeight
        End Get
        Set(ByVal value As Double)
            _payItemDialogHeight = value
        End Set
    End Property

    Public Property PayItemDialogLocation() As Double
        Get
            Return _payItemDialogLocation
        End Get
        Set(ByVal value As Double)
            _payItemDialogLocation = value
        End Set
    End Property

    Public Function SaveSettings() As Boolean
        Dim configFile As StreamWriter = Nothing
        Dim configFileSerializer As XmlSerializer = Nothing

        Try
            configFileSerializer = New XmlSerializer(GetType(classAppSettings))

            Dim configFolder As String = String.Format("{0}\{1}\{2}\{3}", System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), My.Application.Info.CompanyName, My.Application.Info.ProductName, My.Application.Info.Version)

            If Not System.IO.Directory.Exists(configFolder) Then
                System.IO.Directory.CreateDirectory(configFolder)
            End If

            ' False means any existing file is overwritten rather than appended to.
            configFile = New StreamWriter(String.Format("{0}\{1}.config", configFolder, My.Application.Info.ProductName), False)

            configFileSerializer.Serialize(configFile, Me)

            Return True
        Catch ex As Exception
            ' Every failure is rethrown, so this method never returns False. The Finally block
            ' still closes the writer.
            Throw
        Finally
            If Not configFile Is Nothing Then
                configFile.Close()
            End If
        End Try
    End Function

    Public Function LoadSettings() As Boolean
        Dim configFileSerializer As XmlSerializer = Nothing
        Dim configFileStream As FileStream = Nothing
        Dim result As classAppSettings = Nothing

        Try
            configFileSerializer = New XmlSerializer(GetType(classAppSettings))
            Dim configFileInfo As FileInfo = New FileInfo(String.Format("{0}\{1}\{2}\{3}\{4}.config", System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), My.Application.Info.CompanyName, My.Application.Info.ProductName, My.Application.Info.Version, My.Application.Info.ProductName))

            If configFileInfo.Exists Then
                configFileStream = configFileInfo.OpenRead()
                result = CType(configFileSerializer.Deserialize(configFileStream), classAppSettings)

                _payItemDialogWidth = result.PayItemDialogWidth
                _payItemDialogHeight = result.PayItemDialogHeight
                _payItemDialogLocation = result.PayItemDialogLocation

                Return True
            Else
                ' A missing file counts as success and leaves the current values unchanged; on a
                ' new instance they are zero.
                Return True 'Config file doesnt exists yet
            End If
        Catch ex As Exception
            ' Read and deserialize errors are swallowed and reported only as False.
            Return False
        Finally
            If Not configFileStream Is Nothing Then
                configFileStream.Close()
            End If
        End Try
    End Function
End Class
