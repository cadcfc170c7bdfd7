// Stand-in for the host's add-in attribute (Bentley.MstnPlatformNET.AddInAttribute): the task id the add-in is loaded
// and addressed by, and the embedded resource holding its key-in table.
using System;

namespace Bentley.MstnPlatformNET
{
    [AttributeUsage(AttributeTargets.Class)]
    public sealed class AddInAttribute : Attribute
    {
        public string MdlTaskID { get; set; }
        public string KeyinTree { get; set; }
    }
}
