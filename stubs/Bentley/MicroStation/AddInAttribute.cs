// Stand-in for the host's older add-in attribute (Bentley.MicroStation.AddInAttribute): task id and key-in table resource.
using System;

namespace Bentley.MicroStation
{
    [AttributeUsage(AttributeTargets.Class)]
    public sealed class AddInAttribute : Attribute
    {
        public string MdlTaskID { get; set; }
        public string KeyinTree { get; set; }
    }
}
