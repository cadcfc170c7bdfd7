' Hosts the converter as a MicroStation add-in. MicroStation constructs the add-in, which keeps
' itself in a shared field, and then calls Run. Run captures the COM application used by
' SendMessage, initializes the InRoads SDK and starts LoadDataAndShowDialog. That routine creates
' the shared conversion rules and application properties, reads two settings from the assembly's
' .dll.config, loads the rules and shows the main form modally. Once the form closes, it disposes
' the shared rules, properties, alignment project and InRoads data.
Imports System.Drawing.ColorTranslator
Imports System.Configuration

Public Class classConverter

    <Bentley.MicroStation.AddInAttribute(MdlTaskID:="Converter")>
    Public NotInheritable Class classMISAVANConverter
        Inherits Bentley.MicroStation.AddIn

#Region "Private storage"

        Private Shared s_addin As classMISAVANConverter = Nothing
        Private Shared s_comApp As Bentley.Interop.MicroStationDGN.Application = Nothing

#End Region

#Region "Constructor"

        ''' <summary>
        ''' MicroStation passes its MDL descriptor here; storing Me in s_addin is what makes MyAddin
        ''' return this instance.
        ''' </summary>
        Private Sub New(ByVal mdlDesc As IntPtr)
            MyBase.New(mdlDesc)
            s_addin = Me

        End Sub

#End Region

#Region "Public members "

        Protected Overrides Function Run(ByVal commandLine() As String) As Integer
            s_comApp = Bentley.MicroStation.InteropServices.Utilities.ComApp

            'Initialize the InRoads SDK
            Bentley.InRoads.Sdk.SdkManager.Initialize()

            'Call Main Function.
            Call LoadDataAndShowDialog()

            Return 0
        End Function

        'Function called for Message Broadcasting
        Public Shared Sub SendMessage(ByVal message As String)
            ' s_comApp is set in Run, so calling SendMessage before Run has executed fails on a
            ' Nothing reference.
            s_comApp.ShowStatus(message)
        End Sub

#End Region

#Region "Get Data and Show Dialog Function"

        'Load Main Form and start App.
        Private Shared Sub LoadDataAndShowDialog()
            ConversionRules = New classConversionRules
            AppProperties = New classAppProperties

            Call ReadMappedExeConfigurationFile()

            Dim Result As String = Nothing

            ' A non-Nothing result is a message from getConversionRulesPath, which is shown before
            ' loading stops; Nothing lets loading continue.
            Result = AppProperties.getConversionRulesPath
            If Not Result Is Nothing Then
                SendMessage(Result)
                Exit Sub
            End If

            ' FileNotFoundException is caught before the general Exception because Visual Basic
            ' uses the first matching Catch; it adds the missing file's name to the message. Both
            ' catch paths dispose and clear AppProperties and return without showing the form.
            Try
                ConversionRules.LoadConversionRules(AppProperties)
                AppProperties.Form.ToolStripStatusLabel1.Text = "Conversion rules loaded - " & AppProperties.ConversionRules & "."
                AppProperties.Form.LoadComboBoxes()

            Catch ex As System.IO.FileNotFoundException
                SendMessage("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message & " " & ex.FileName)
                AppProperties.Dispose()
                AppProperties = Nothing
                Exit Sub
            Catch ex As Exception
                SendMessage("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                AppProperties.Dispose()
                AppProperties = Nothing
                Exit Sub
            End Try

            'Call Form 
            AppProperties.Form.ShowDialog()

            SendMessage("Converter Complete.")

            AppProperties.Dispose()
            AppProperties = Nothing

            ConversionRules.Dispose()
            ConversionRules = Nothing

            ' AlignmentProject and InRoadsData may not have been created during the session, so
            ' each is released only when set.
            If Not AlignmentProject Is Nothing Then
                AlignmentProject.Delete()
                AlignmentProject = Nothing
            End If

            If Not InRoadsData Is Nothing Then
                InRoadsData.Dispose()
                InRoadsData = Nothing
            End If

            GC.Collect()

        End Sub

        'Reads the Configuration file
        Private Shared Sub ReadMappedExeConfigurationFile()

            Try
                Dim exeFileMap As _
                    New ExeConfigurationFileMap

                ' The config file sits beside the executing assembly and is named after it; for
                ' example, an assembly QuaroLia in folder D reads D\QuaroLia.dll.config.
                Dim configFile As New System.IO.FileInfo(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location), My.Application.Info.AssemblyName & ".dll.config"))
                exeFileMap.ExeConfigFilename = configFile.FullName


                Dim ExeConfig As Configuration = _
                ConfigurationManager.OpenMappedExeConfiguration( _
                exeFileMap, ConfigurationUserLevel.None)

                'get user settings section
                Dim redirectSection As _
                    ClientSettingsSection =  _
                    CType(ExeConfig.GetSection( _
                    "userSettings/QuaroLia.My.MySettings"),  _
                    ClientSettingsSection)

                ' Each setting is read by name from the user settings section and copied into
                ' My.Settings; a setting missing from the section becomes an empty string.
                My.Settings.SOFTWARE_ROOT = GetXMLValue(redirectSection, emSettings.SOFTWARE_ROOT.ToString)
                My.Settings.STANDARDS_FILE = GetXMLValue(redirectSection, emSettings.STANDARDS_FILE.ToString)

                ' The confirmation is shown only when the file exists on disk.
                If New System.IO.FileInfo(exeFileMap.ExeConfigFilename).Exists Then
                    SendMessage("Configuration data read from, " & exeFileMap.ExeConfigFilename & ".")
                End If

            Catch ex As Exception
                ' Any failure, such as a missing settings section leaving redirectSection as
                ' Nothing, is only reported, and loading continues with whatever My.Settings
                ' already held.
                SendMessage("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message & " " & ex.Message)
            End Try
        End Sub

        'Gets XML Value stored in the Sttings File.
        Private Shared Function GetXMLValue(ByVal Section As System.Configuration.ClientSettingsSection, ByVal VariableName As String) As String
            ' Settings.Get returns Nothing when no setting has that name; otherwise the stored
            ' value is the inner text of its XML element.
            Dim SettingElement As System.Configuration.SettingElement = Section.Settings.Get(VariableName)

            If Not SettingElement Is Nothing Then
                Return SettingElement.Value.ValueXml.InnerText
            End If

            Return ""
        End Function

#End Region


        ''' <summary>
        ''' Returns Nothing until MicroStation has constructed the add-in.
        ''' </summary>
        Friend Shared ReadOnly Property MyAddin() As Bentley.MicroStation.AddIn
            Get
                Return s_addin
            End Get
        End Property

        Friend Shared ReadOnly Property ComApp() As Bentley.Interop.MicroStationDGN.Application
            Get
                Return s_comApp
            End Get
        End Property

#Region "Methods"
        ''' <summary>
        ''' A reload repeats the full load-and-show sequence with newly created shared objects; Run
        ''' is not repeated, so the COM application captured earlier is kept.
        ''' </summary>
        Private Sub AddInMain_ReloadEvent(ByVal sender As Bentley.MicroStation.AddIn, ByVal eventArgs As Bentley.MicroStation.AddIn.ReloadEventArgs) Handles MyBase.ReloadEvent
            Call LoadDataAndShowDialog()
        End Sub

        Private Sub AddInMain_UnloadedEvent(ByVal sender As Bentley.MicroStation.AddIn, ByVal eventArgs As Bentley.MicroStation.AddIn.UnloadedEventArgs) Handles MyBase.UnloadedEvent
        End Sub

        Private Sub AddInMain_UnloadingEvent(ByVal sender As Bentley.MicroStation.AddIn, ByVal eventArgs As Bentley.MicroStation.AddIn.UnloadingEventArgs) Handles MyBase.UnloadingEvent
            MyBase.OnUnloading(eventArgs)
        End Sub
#End Region

    End Class

End Class
