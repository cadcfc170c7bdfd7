' Fills the inspector form's text boxes, one per property, with values read from
' PELTELINAutoCADEnvironment when the form loads.
Imports PELTELIN.CADD.Civil3D

Namespace EntityManagerCore
Public Class formPELTELINEnvironmentInspector

    ''' <summary>
    ''' Runs when the form loads, before it is first shown, so the boxes hold the values read at
    ''' that moment; later changes are not shown unless the form loads again.
    ''' </summary>
    Private Sub formPELTELINEnvironmentInspector_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    ' Each line copies one environment property into its own text box.
    txtReleaseVersion.text = PELTELINAutoCADEnvironment.ReleaseVersion
    txtCivil3DProfileName.text = PELTELINAutoCADEnvironment.Civil3DProfileName
    txtAutoCADProfileName.text = PELTELINAutoCADEnvironment.AutoCADProfileName
    txtPlotDeviceName.text = PELTELINAutoCADEnvironment.PlotDeviceName
    txtMediaName.text = PELTELINAutoCADEnvironment.MediaName
    ' Visual Basic ignores case, so Text and text name the same property.
    txtCADDPlatform.Text = PELTELINAutoCADEnvironment.CADDPlatform
    txtAcadLocation.Text = PELTELINAutoCADEnvironment.InstallationDirectory
    txtProgId.text = PELTELINAutoCADEnvironment.ProgID
    ' The Reg properties here and the Env properties below fill separate boxes, so both sets of
    ' directory values appear together.
    txtLocalDirectoryReg.text = PELTELINAutoCADEnvironment.LocalDirectoryReg
    txtProjectsDirectoryReg.text = PELTELINAutoCADEnvironment.ProjectsDirectoryReg
    txtServerDirectoryReg.text = PELTELINAutoCADEnvironment.ServerDirectoryReg
    txtLocalDirectory.text = PELTELINAutoCADEnvironment.LocalDirectoryEnv
    txtProjectsDirectory.text = PELTELINAutoCADEnvironment.ProjectsDirectoryEnv
    txtServerDirectory.text = PELTELINAutoCADEnvironment.ServerDirectoryEnv
    txtAppsDirectory.text = PELTELINAutoCADEnvironment.AppsDirectory
    txtAppsUtlDirectory.text = PELTELINAutoCADEnvironment.AppsUtlDirectory
    txtDataDirectory.text = PELTELINAutoCADEnvironment.DataDirectory
    txtTemplatesDirectory.text = PELTELINAutoCADEnvironment.TemplatesDirectory
    txtProjectTemplateDirectory.text = PELTELINAutoCADEnvironment.ProjectTemplateDirectory
    txtSupportDirectory.text = PELTELINAutoCADEnvironment.SupportDirectory
    txtProfileDirectory.text = PELTELINAutoCADEnvironment.ProfilesDirectory
    txtPlotDirectory.text = PELTELINAutoCADEnvironment.PlotDirectory
    ' The last four boxes show the GS values.
    txtGhostScriptDirectory.text = PELTELINAutoCADEnvironment.GSRootDirectory
    txtGSCommandString.text = PELTELINAutoCADEnvironment.GSCommandString
    txtGSLibDirectory.text = PELTELINAutoCADEnvironment.GSLibDirectory
    txtGSTempDirectory.text = PELTELINAutoCADEnvironment.GSTempDirectory

  End Sub

End Class
End Namespace
