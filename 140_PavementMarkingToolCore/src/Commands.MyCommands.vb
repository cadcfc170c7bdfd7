' Registers the PavementMarkingCore command with AutoCAD. Running the command reads the tool's
' embedded icon image from the executing assembly and passes it to AppSettings.DevComments.Usage,
' together with a title and a welcome message that points to the wiki.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports TalvoVioCore

'This line is not mandatory, but improves loading performances
<Assembly: CommandClass(GetType(PavementMarkingToolCore.Commands.MyCommands))>
<Assembly: CommandClass(GetType(PavementMarkingToolCore.Commands))>

Partial Public Class Commands

    Public Class MyCommands


        <CommandMethod("PavementMarkingCore")>
        Public Sub PavementMarkingTool()
            ' The resource name must match the embedded file's namespace-qualified path exactly,
            ' or GetManifestResourceStream returns Nothing.
            Dim strm As System.IO.Stream = System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("PavementMarkingToolCore.Resources.Images.PavementMarkingToolCoreIcon.png")

            AppSettings.DevComments.Usage(strm, "Pavement Marking Tool Core",
        "Welcome!" & vbCrLf &
        "For more information or assistance with this tool please refer to the wiki page.", "PavmentMarkingToolCore")
        End Sub


    End Class

End Class
