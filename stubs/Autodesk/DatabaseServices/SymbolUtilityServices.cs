// Stand-in for Autodesk.AutoCAD.DatabaseServices.SymbolUtilityServices: the standard names and their lookups.
using System;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.DatabaseServices
{
    /// <summary>
    /// Id lookups cast the table's target and use its name indexer, so a missing record throws
    /// KeyNotFound; name checks compare against the fixed names without case.
    /// </summary>
    public static class SymbolUtilityServices
    {
        public static string BlockModelSpaceName => BlockTableRecord.ModelSpace;
        public static string BlockPaperSpaceName => BlockTableRecord.PaperSpace;
        public static string LayerZeroName => "0";
        public static string LinetypeContinuousName => "Continuous";
        public static string LinetypeByLayerName => "ByLayer";
        public static string LinetypeByBlockName => "ByBlock";
        public static string TextStyleStandardName => "Standard";

        public static ObjectId GetBlockModelSpaceId(Database db) => ((BlockTable)db.BlockTableId.Target)[BlockModelSpaceName];
        public static ObjectId GetBlockPaperSpaceId(Database db) => ((BlockTable)db.BlockTableId.Target)[BlockPaperSpaceName];
        public static ObjectId GetLayerZeroId(Database db) => ((LayerTable)db.LayerTableId.Target)[LayerZeroName];
        public static ObjectId GetLinetypeContinuousId(Database db) => ((LinetypeTable)db.LinetypeTableId.Target)[LinetypeContinuousName];
        public static ObjectId GetLinetypeByLayerId(Database db) => ((LinetypeTable)db.LinetypeTableId.Target)[LinetypeByLayerName];
        public static ObjectId GetLinetypeByBlockId(Database db) => ((LinetypeTable)db.LinetypeTableId.Target)[LinetypeByBlockName];

        public static bool IsBlockModelSpaceName(string name) => string.Equals(name, BlockModelSpaceName, StringComparison.OrdinalIgnoreCase);
        public static bool IsBlockPaperSpaceName(string name) => string.Equals(name, BlockPaperSpaceName, StringComparison.OrdinalIgnoreCase);

        /// <summary>Throws for an empty name or one holding a character symbol names may not hold.</summary>
        public static void ValidateSymbolName(string name, bool allowVerticalBar)
        {
            if (string.IsNullOrWhiteSpace(name) || name.IndexOfAny("<>/\\\":;?*=`".ToCharArray()) >= 0 || (!allowVerticalBar && name.Contains("|")))
                throw new Runtime.Exception(ErrorStatus.InvalidInput, "eInvalidInput: " + name);
        }
    }
}
