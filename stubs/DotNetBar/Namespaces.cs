// Stand-in for namespaces of the DotNetBar suite that 040_APP imports and does not call (DevComponents.AdvTree,
// DevComponents.DotNetBar2, DevComponents.DotNetBar2.Controls): one internal placeholder each.
namespace DevComponents.AdvTree { internal class Placeholder { } }
namespace DevComponents.DotNetBar2 { internal class Placeholder { } }
namespace DevComponents.DotNetBar2.Controls { internal class Placeholder { } }
