/*
 * Holds the fixed lists of pay item group and type names and maps between the PayItemType enum and
 * those display names by array position. A fixed set of six types counts as linear, and every
 * other type counts as a cell type.
 */
using System;
using System.Xml.Serialization;
using System.Windows.Forms;

namespace Signals
{    
    public class Constants
    {
        static public string[] PayItemGroups { get; } 
            = new string[] { "Signalization", "Signing", "Pavement Marking", "ITS", "Highway Lighting" };

        /// <summary>
        /// Order matters here. Both GetPayItemType overloads and SignalCellMapping.GetSignalCells
        /// use an enum value's number as the index into this array, so inserting a name shifts
        /// every later mapping.
        /// </summary>
        static public string[] PayItemTypes { get; } 
            = new string[] {
            "Aluminum Signal Poles"
            , "Cable"
            , "CCTV Poles"
            , "Conduit"
            , "Controllers and Cabinets"
            , "Electrical Service & Wires"
            , "Fiberglass Insulators"
            , "Inductive Loop Detectors"
            , "Light Pole Conduit"
            , "Loop Assemblies"
            , "Mast Arm Assemblies"
            , "Messenger Wire"
            , "Midblock Crosswalk Assemblies"
            , "Mounting Assemblies"
            , "Pedestrian Detector"
            , "Pedestrian Signals"
            , "Prestressed Concrete Poles"
            , "Pull and Junction Boxes"
            , "Signal Head Auxiliaries"
            , "Signal Pre-Emption"
            , "Span Wire Assemblies"
            , "Strain Poles"
            , "Traffic Signals"
            , "Vehicle Detection System"
            };
        static public string GetPayItemType(PayItemType payItemType)
        {
            // A value whose number falls outside 0 to 23 throws IndexOutOfRangeException instead
            // of returning a name.
            return PayItemTypes[(int)payItemType];
        }
        static public PayItemType GetPayItemType(string name)
        {
            // The comparison is exact and case-sensitive, so "conduit" or a null name falls
            // through to Invalid.
            for (PayItemType payItemType = PayItemType.AluminumSignalPoles; (int)payItemType < PayItemTypes.Length; payItemType++)
            {
                if (string.Equals(name, PayItemTypes[(int)payItemType])) return payItemType;
            }
            return PayItemType.Invalid;
        }
        static public bool IsLinearPayItemType(PayItemType payItemType)
        {
            return (payItemType == PayItemType.Conduit
                || payItemType == PayItemType.LightPoleConduit
                || payItemType == PayItemType.Cable
                || payItemType == PayItemType.ElectricalServiceWires
                || payItemType == PayItemType.MessengerWire
                || payItemType == PayItemType.SpanWireAssemblies);
        }
        static public bool IsCellPayItemType(PayItemType payItemType)
        {
            // Anything not in the linear set counts as a cell, including Invalid.
            return !IsLinearPayItemType(payItemType);
        }
    }
} // namespace
