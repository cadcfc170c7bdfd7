// Stand-in for Autodesk.AutoCAD.DatabaseServices.LayerTableRecord: a layer with its colour, line type, line
// weight and on/off, frozen, locked and plot states.
using Autodesk.AutoCAD.Colors;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class LayerTableRecord : SymbolTableRecord
    {
        private Color color = Color.FromColorIndex(ColorMethod.ByAci, 7);
        private LineWeight lineWeight = LineWeight.ByLineWeightDefault;
        private ObjectId linetypeObjectId;
        private bool isOff, isFrozen, isLocked, isPlottable = true;
        private string description = "";
        private string plotStyleName = "Normal";

        public Color Color { get => color; set { RecordChange(); color = value; } }
        public LineWeight LineWeight { get => lineWeight; set { RecordChange(); lineWeight = value; } }
        public ObjectId LinetypeObjectId { get => linetypeObjectId; set { RecordChange(); linetypeObjectId = value; } }
        public bool IsOff { get => isOff; set { RecordChange(); isOff = value; } }
        public bool IsFrozen { get => isFrozen; set { RecordChange(); isFrozen = value; } }
        public bool IsLocked { get => isLocked; set { RecordChange(); isLocked = value; } }
        public bool IsPlottable { get => isPlottable; set { RecordChange(); isPlottable = value; } }
        public string Description { get => description; set { RecordChange(); description = value; } }
        /// <summary>The layer's named plot style (an entry of the drawing's plot style name dictionary).</summary>
        public string PlotStyleName { get => plotStyleName; set { RecordChange(); plotStyleName = value ?? ""; } }
    }
}
