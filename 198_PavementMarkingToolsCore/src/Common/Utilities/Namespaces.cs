// Namespaces the files import whose classes are declared elsewhere in this tool (Program.cs, mainuserform.xaml.cs).
namespace Common.ListItems { }
namespace Common.DbSerialization { }
namespace Autodesk.AutoCAD.Windows.ToolPalette { }
