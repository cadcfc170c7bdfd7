Imports System.Reflection

' What My.Application.Info reads of the program: the main form's caption and the About box.
<Assembly: AssemblyTitle("Create 3D Deliverables")>
<Assembly: AssemblyProduct("Create 3D Deliverables")>
<Assembly: AssemblyDescription("Copies the 3D deliverable files of a project (LandXML, models) into the deliverable folders named by the commands.")>
<Assembly: AssemblyVersion("1.0.0.0")>
<Assembly: AssemblyFileVersion("1.0.0.0")>
