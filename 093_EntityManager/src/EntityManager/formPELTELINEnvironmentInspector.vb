' Shows a read-only snapshot of the Civil 3D environment settings when the form loads. Each text
' box receives one value read through the PELTELINAutoCADEnvironment type name, so no instance is
' created or passed in. The values are grouped as release and profile names, platform and
' registry-related entries, working directories, and GhostScript settings.
Namespace EntityManager
Public Class formPELTELINEnvironmentInspector

    ''' <summary>
    ''' Runs once per form load, so later changes to the environment values do not show until the
    ''' form is opened again.
    ''' </summary>
    Private Sub formPELTELINEnvironmentInspector_Load(sender As Object, e As EventArgs) Handles Me.Load
        '****************************************************************************************
        'Populate fields:
        txtReleaseVersion.Text = PELTELIN.CADD.Civil3D.PELTELINAutoCADEnvironment.ReleaseVersion
        txtCivil3DProfileName.Text = PELTELIN.CADD.Civil3D.PELTELINAutoCADEnvironment.Civil3DProfileName
        txtAutoCADProfileName.Text = PELTELIN.CADD.Civil3D.PELTELINAutoCADEnvironment.AutoCADProfileName
        txtPlotDeviceName.Text = PELTELIN.CADD.Civil3D.PELTELINAutoCADEnvironment.PlotDeviceName
        txtMediaName.Text = PELTELIN.CADD.Civil3D.PELTELINAutoCADEnvironment.MediaName

        ' Platform, installation directory and ProgID come before the directory entries.
        txtCADDPlatform.Text = PELTELIN.CADD.Civil3D.PELTELINAutoCADEnvironment.CADDPlatform
        txtAcadLocation.Text = PELTELIN.CADD.Civil3D.PELTELINAutoCADEnvironment.InstallationDirectory
        txtProgId.Text = PELTELIN.CADD.Civil3D.PELTELINAutoCADEnvironment.ProgID
        ' Local, projects and server directories each appear twice, once from a Reg property here
        ' and once from an Env property below, so the two values can be compared side by side.
        txtLocalDirectoryReg.Text = PELTELIN.CADD.Civil3D.PELTELINAutoCADEnvironment.LocalDirectoryReg
        txtProjectsDirectoryReg.Text = PELTELIN.CADD.Civil3D.PELTELINAutoCADEnvironment.ProjectsDirectoryReg
        txtServerDirectoryReg.Text = PELTELIN.CADD.Civil3D.PELTELINAutoCADEnvironment.ServerDirectoryReg

        txtLocalDirectory.Text = PELTELIN.CADD.Civil3D.PELTELINAutoCADEnvironment.LocalDirectoryEnv
        txtProjectsDirectory.Text = PELTELIN.CADD.Civil3D.PELTELINAutoCADEnvironment.ProjectsDirectoryEnv
        txtServerDirectory.Text = PELTELIN.CADD.Civil3D.PELTELINAutoCADEnvironment.ServerDirectoryEnv
        txtAppsDirectory.Text = PELTELIN.CADD.Civil3D.PELTELINAutoCADEnvironment.AppsDirectory
        txtAppsUtlDirectory.Text = PELTELIN.CADD.Civil3D.PELTELINAutoCADEnvironment.AppsUtlDirectory
        txtDataDirectory.Text = PELTELIN.CADD.Civil3D.PELTELINAutoCADEnvironment.DataDirectory
        txtTemplatesDirectory.Text = PELTELIN.CADD.Civil3D.PELTELINAutoCADEnvironment.TemplatesDirectory
        txtProjectTemplateDirectory.Text = PELTELIN.CADD.Civil3D.PELTELINAutoCADEnvironment.ProjectTemplateDirectory
        txtSupportDirectory.Text = PELTELIN.CADD.Civil3D.PELTELINAutoCADEnvironment.SupportDirectory
        txtProfileDirectory.Text = PELTELIN.CADD.Civil3D.PELTELINAutoCADEnvironment.ProfilesDirectory
        txtPlotDirectory.Text = PELTELIN.CADD.Civil3D.PELTELINAutoCADEnvironment.PlotDirectory

        ' GhostScript root, library and temp directories and the command string are grouped last.
        txtGhostScriptDirectory.Text = PELTELIN.CADD.Civil3D.PELTELINAutoCADEnvironment.GSRootDirectory
        txtGSCommandString.Text = PELTELIN.CADD.Civil3D.PELTELINAutoCADEnvironment.GSCommandString
        txtGSLibDirectory.Text = PELTELIN.CADD.Civil3D.PELTELINAutoCADEnvironment.GSLibDirectory
        txtGSTempDirectory.Text = PELTELIN.CADD.Civil3D.PELTELINAutoCADEnvironment.GSTempDirectory
        '****************************************************************************************
    End Sub

End Class
End Namespace
