/*
 * Maps integer indices to fixed names: a north-arrow cell per scale index, a design-file name
 * prefix per file type, and a file-type cell per type, with a separate set of cells when isFF is
 * true. An out-of-range index falls back to the index-0 entry of each table.
 */
using Bentley.Interop.MicroStationDGN;
using Bentley.MicroStation.InteropServices;
using System.Windows.Forms;
using System.Xml;

namespace KeyMapPdf
{
    public static class ApplicationSettings
    {
        private static System.Xml.XmlDocument Doc;
        /// <summary>
        /// Scale indices 0, 1 and 2 pick distinct arrow cells; any other index, including a
        /// negative one, gives the index-0 name.
        /// </summary>
        public static string NorthArrowName(int skaleIndex)
        {
            switch (skaleIndex)
            {
                case 0:
                    return "KMNorthArr2M";
                case 1:
                    return "KMNorthArr4M";
                case 2:
                    return "KMNorthArr8M";
                default:
                    return "KMNorthArr2M";
            }
        }
        /// <summary>
        /// Types 0 to 9 each have their own prefix; any other value returns the type-0 prefix.
        /// </summary>
        public static string DGNNamePrefix(int fType)
        {
            switch (fType)
            {
                case 0:
                    return "keysrd";
                case 1:
                    return "cscovr";
                case 2:
                    return "rwcovr";
                case 3:
                    return "mmcovr";
                case 4:
                    return "rwfacs";
                case 5:
                    return "keysar";
                case 6:
                    return "keysld";
                case 7:
                    return "keyslt";
                case 8:
                    return "keyssg";
                case 9:
                    return "keyssp";
                default:
                    return "keysrd";
            }
        }
        /// <summary>
        /// Only types 0 to 8 are mapped, so type 9, which has a prefix in DGNNamePrefix, gets the
        /// default cell "KSRoadwayFF" or "KSRoadway". Types 1 to 4 return the same cell whatever
        /// isFF is.
        /// </summary>
        public static string FileTypeCell(int fType, bool isFF)
        {
            if (isFF)
            {
                switch (fType)
                {
                    case 0:
                        return "KSRoadwayFF";
                    case 1:
                        return "CSCOVR";
                    case 2:
                        return "RWCOVR";
                    case 3:
                        return "MMCOVR";
                    case 4:
                        return "RWFACS";
                    case 5:
                        return "KSLandscapeFF";
                    case 6:
                        return "KSLightingFF";
                    case 7:
                        return "KSSignalsFF";
                    case 8:
                        return "KSSigningFF";
                    default:
                        return "KSRoadwayFF";
                }
            }
            else
            {
                switch (fType)
                {
                    case 0:
                        return "KSRoadway";
                    case 1:
                        return "CSCOVR";
                    case 2:
                        return "RWCOVR";
                    case 3:
                        return "MMCOVR";
                    case 4:
                        return "RWFACS";
                    case 5:
                        return "KSLandscape";
                    case 6:
                        return "KSLighting";
                    case 7:
                        return "KSSignals";
                    case 8:
                        return "KSSigning";
                    default:
                        return "KSRoadway";
                }
            }
        }
    }
}
