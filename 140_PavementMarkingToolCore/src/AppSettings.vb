' Holds the pay item dialog's width, height and location values and four pay item history lists,
' and saves them as XML in a per-user application data file. SaveSettings serializes the whole
' instance with XmlSerializer. LoadSettings deserializes a second instance from the same path and
' copies each field back into this one. Both methods build the path from the company name, product
' name and version, so a new version reads and writes its own file and starts without the earlier
' values.
Partial Public Class AppSettings
    ''' <summary>
    ''' XmlSerializer needs a public parameterless constructor to create the instance it fills
    ''' during LoadSettings.
    ''' </summary>
    Public Sub New()
    End Sub
    Private _payItemDialogWidth As Double
    Public Property PayItemDialogWidth() As Double
        Get
            Return _payItemDialogWidth
        End Get
        Set(ByVal value As Double)
            _payItemDialogWidth = value
        End Set
    End Property

    Private _payItemDialogHeight As Double
    Public Property PayItemDialogHeight() As Double
        Get
            Return _payItemDialogHeight
        End Get
        Set(ByVal value As Double)
            _payItemDialogHeight = value
        End Set
    End Property

    Private _payItemDialogLocation As Double
    Public Property PayItemDialogLocation() As Double
        Get
            Return _payItemDialogLocation
        End Get
        Set(ByVal value As Double)
            _payItemDialogLocation = value
        End Set
    End Property


    ''' <summary>
    ''' Each history list stays Nothing until a caller assigns it or LoadSettings copies one in, so
    ''' code that reads these lists has to handle Nothing.
    ''' </summary>
    Private _insideStripePayItemHistory As List(Of TalvoVioCore.PavementMarking)
    Public Property InsideStripePayItemHistory() As List(Of TalvoVioCore.PavementMarking)
        Get
            Return _insideStripePayItemHistory
        End Get
        Set(ByVal value As List(Of TalvoVioCore.PavementMarking))
            _insideStripePayItemHistory = value
        End Set
    End Property

    Private _outsideStripePayItemHistory As List(Of TalvoVioCore.PavementMarking)
    Public Property OutsideStripePayItemHistory() As List(Of TalvoVioCore.PavementMarking)
        Get
            Return _outsideStripePayItemHistory
        End Get
        Set(ByVal value As List(Of TalvoVioCore.PavementMarking))
            _outsideStripePayItemHistory = value
        End Set
    End Property

    Private _seperatorPayItemHistory As List(Of TalvoVioCore.PavementMarking)
    Public Property SeperatorPayItemHistory() As List(Of TalvoVioCore.PavementMarking)
        Get
            Return _seperatorPayItemHistory
        End Get
        Set(ByVal value As List(Of TalvoVioCore.PavementMarking))
            _seperatorPayItemHistory = value
        End Set
    End Property

    Private _chevronPayItemHistory As List(Of TalvoVioCore.PavementMarking)
    Public Property ChevronPayItemHistory() As List(Of TalvoVioCore.PavementMarking)
        Get
            Return _chevronPayItemHistory
        End Get
        Set(ByVal value As List(Of TalvoVioCore.PavementMarking))
            _chevronPayItemHistory = value
        End Set
    End Property
    Public Enum HistoryType
        insidestripe
        outsidestripe
        seperator
        chevron
    End Enum

    ''' <summary>
    ''' Returns True after writing. Any failure, from creating the directory to serializing, is
    ''' rethrown to the caller, so the function never returns False.
    ''' </summary>
    Public Function SaveSettings() As Boolean
        Dim writer As System.IO.StreamWriter = Nothing
        Dim serializer As System.Xml.Serialization.XmlSerializer = Nothing
        Try
            serializer = New System.Xml.Serialization.XmlSerializer(GetType(AppSettings))
            ' The folder is ApplicationData\CompanyName\ProductName\Version. LoadSettings builds
            ' the same path inline, so the two must be changed together or saved settings will not
            ' be found.
            Dim configDirectoryPath As String = String.Format("{0}\{1}\{2}\{3}", Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), My.Application.Info.CompanyName, My.Application.Info.ProductName, My.Application.Info.Version)
            If Not System.IO.Directory.Exists(configDirectoryPath) Then
                'Directory doesn't exist so create it
                System.IO.Directory.CreateDirectory(configDirectoryPath)
            End If
            ' Append is False, so each save replaces the whole file rather than adding a second
            ' XML document after the first.
            writer = New System.IO.StreamWriter(String.Format("{0}\{1}.config", configDirectoryPath, My.Application.Info.ProductName), False)
            serializer.Serialize(writer, Me)
            Return True
        Catch ex As Exception
            ' Throw keeps the original stack trace, and the Finally block still runs first, so the
            ' writer is closed before the exception reaches the caller.
            Throw
        Finally
            If writer IsNot Nothing Then
                writer.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the file was read. It returns False when the file does not exist, because
    ''' Return Nothing in a Boolean function gives False, and also when opening or deserializing
    ''' fails. On either False result this instance keeps its current values.
    ''' </summary>
    Public Function LoadSettings() As Boolean
        Dim serializer As System.Xml.Serialization.XmlSerializer = Nothing
        Dim reader As System.IO.FileStream = Nothing
        Dim settings As AppSettings = Nothing
        Try
            serializer = New System.Xml.Serialization.XmlSerializer(GetType(AppSettings))
            Dim config As New System.IO.FileInfo(String.Format("{0}\{1}\{2}\{3}\{4}.config", Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), My.Application.Info.CompanyName, My.Application.Info.ProductName, My.Application.Info.Version, My.Application.Info.ProductName))
            If config.Exists Then
                reader = config.OpenRead
                ' XmlSerializer always builds a new object, so the values are read into a separate
                ' instance and copied field by field into Me. The lists are taken over by
                ' reference from that instance.
                settings = CType(serializer.Deserialize(reader), AppSettings)

                _payItemDialogWidth = settings.PayItemDialogWidth
                _payItemDialogHeight = settings.PayItemDialogHeight
                _payItemDialogLocation = settings.PayItemDialogLocation

                _insideStripePayItemHistory = settings.InsideStripePayItemHistory
                _outsideStripePayItemHistory = settings.OutsideStripePayItemHistory
                _seperatorPayItemHistory = settings.SeperatorPayItemHistory
                _chevronPayItemHistory = settings.ChevronPayItemHistory


                Return True
            Else
                Return Nothing
            End If
        Catch ex As Exception
            ' Unlike SaveSettings, errors are swallowed here, so an unreadable file leaves the
            ' current values in place. No field is assigned before deserializing succeeds.
            Return False
        Finally
            ' The stream is closed on success and on failure. It is still Nothing when the file is
            ' missing, so the check skips it then.
            If reader IsNot Nothing Then
                reader.Close()
            End If
        End Try
    End Function
End Class
