// Stand-in for Autodesk.AutoCAD.DatabaseServices.LayerStateManager: a drawing's saved layer states (kept with the open
// database, not written to the drawing file; names compared without case). A state keeps, for every layer, the
// properties its mask names. ExportLayerState writes the state to a file of the stand-in's own plain format: a
// "LayerState <name>" line, a "Mask <masks>" line, then one line a layer, its name and the kept properties separated
// by tabs (On, Frozen, Locked, Plot, Color index, LineType name, LineWeight, PlotStyle).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class LayerStateManager
    {
        private readonly Database database;
        private readonly Dictionary<string, (LayerStateMasks mask, List<string> layers)> states =
            new Dictionary<string, (LayerStateMasks, List<string>)>(StringComparer.OrdinalIgnoreCase);

        internal LayerStateManager(Database database) { this.database = database; }

        public bool HasLayerState(string name) => states.ContainsKey(name ?? "");

        public void DeleteLayerState(string name)
        {
            if (!states.Remove(name ?? "")) throw new Runtime.Exception(Runtime.ErrorStatus.KeyNotFound, "eKeyNotFound: " + name);
        }

        public void SaveLayerState(string name, LayerStateMasks mask, ObjectId viewportId)
        {
            var layers = ((LayerTable)database.LayerTableId.Target).Cast<ObjectId>().Select(id => (LayerTableRecord)id.Target).Select(l =>
            {
                var values = new List<string> { l.Name };
                if (mask.HasFlag(LayerStateMasks.On)) values.Add("On=" + !l.IsOff);
                if (mask.HasFlag(LayerStateMasks.Frozen)) values.Add("Frozen=" + l.IsFrozen);
                if (mask.HasFlag(LayerStateMasks.Locked)) values.Add("Locked=" + l.IsLocked);
                if (mask.HasFlag(LayerStateMasks.Plot)) values.Add("Plot=" + l.IsPlottable);
                if (mask.HasFlag(LayerStateMasks.Color)) values.Add("Color=" + l.Color.ColorIndex);
                if (mask.HasFlag(LayerStateMasks.LineType)) values.Add("LineType=" + ((l.LinetypeObjectId.Target as LinetypeTableRecord)?.Name ?? "Continuous"));
                if (mask.HasFlag(LayerStateMasks.LineWeight)) values.Add("LineWeight=" + l.LineWeight);
                if (mask.HasFlag(LayerStateMasks.PlotStyle)) values.Add("PlotStyle=" + l.PlotStyleName);
                return string.Join("\t", values);
            }).ToList();
            states[name] = (mask, layers);
        }

        public void ExportLayerState(string name, string fileName)
        {
            if (!states.TryGetValue(name ?? "", out var state)) throw new Runtime.Exception(Runtime.ErrorStatus.KeyNotFound, "eKeyNotFound: " + name);
            File.WriteAllLines(fileName, new[] { "LayerState " + name, "Mask " + state.mask }.Concat(state.layers));
        }
    }
}
