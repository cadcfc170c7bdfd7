/*
 * Callback signature that passes the name of a chosen assembly, as a plain string, to whoever
 * subscribes.
 */
using Bentley.RalmeNo.GeometryModel.SDK;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.GeometryNET;
using Bentley.Interop.MicroStationDGN;
using Bentley.MstnPlatformNET;
using Bentley.MstnPlatformNET.InteropServices;
using System.Xml.Serialization;

namespace BraviLia
{
    public delegate void AssemblySelected(string assemblyName);
}
