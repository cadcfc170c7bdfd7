// Stand-in: namespace markers for the civil engine's namespaces that the civil model (016_BentleyRalmeNo) imports, that no
// part declares and whose members it does not call: only the namespaces are stood in for (each holds one internal marker).

namespace Be.Rule { internal static class NamespaceHolder { } }
namespace Be.Imodel { internal static class NamespaceHolder { } }
namespace Bentley.RalmeNo.Graphics.EC { internal static class NamespaceHolder { } }
namespace Bentley.RalmeNo.Graphics.Annotation { internal static class NamespaceHolder { } }
namespace Bentley.RalmeNo.DgnPlatform.Platform { internal static class NamespaceHolder { } }
namespace Bentley.RalmeNo.CompatibilityAssist.DependentProperty { internal static class NamespaceHolder { } }
namespace Bentley.RalmeNo.Objects.Support { internal static class NamespaceHolder { } }
namespace Bentley.RalmeNo.Objects.Reporting { internal static class NamespaceHolder { } }
namespace Bentley.RalmeNo.Objects.Tagging { internal static class NamespaceHolder { } }
namespace Bentley.RalmeNo.AnnotationModel { internal static class NamespaceHolder { } }
namespace Bentley.RalmeNo.Utilities { internal static class NamespaceHolder { } }
namespace Bentley.RalmeNo.Application { internal static class NamespaceHolder { } }
namespace Bentley.RalmeNo.CadSystem.Interfaces.Data { internal static class NamespaceHolder { } }
namespace Bentley.RalmeNo.DomainModel.Checking { internal static class NamespaceHolder { } }
namespace Bentley.RalmeNo.DomainModel.FDO.Proxy { internal static class NamespaceHolder { } }
