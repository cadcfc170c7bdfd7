// Stand-in for a reference attachment of a model: the attached design file (read from its file), the model shown and
// the logical name and description it was attached under. The stand-in keeps a model's attachments in memory while
// its file is open.
using System.Collections.Generic;
using System.Runtime.CompilerServices;

namespace Bentley.Host
{
    public sealed class AttachmentData
    {
        private static readonly ConditionalWeakTable<ModelData, List<AttachmentData>> attachments = new ConditionalWeakTable<ModelData, List<AttachmentData>>();

        public string Path { get; set; }
        public string ModelName { get; set; }
        public string LogicalName { get; set; } = string.Empty;
        public string Description { get; set; } = string.Empty;
        public DesignData Design { get; set; }
        public bool ElementsVisible { get; set; } = true;
        public bool DisplayFlag { get; set; } = true;
        public Bentley.Interop.MicroStationDGN.Point3d MasterOrigin { get; set; }
        public Bentley.Interop.MicroStationDGN.Point3d ReferenceOrigin { get; set; }
        public bool TrueScale { get; set; } = true;
        /// <summary>The attachment's other settings by name (absent ones have their default).</summary>
        public Dictionary<string, object> Settings { get; } = new Dictionary<string, object>();

        /// <summary>The attachments of a model, in the order they were made.</summary>
        public static List<AttachmentData> Of(ModelData model)
        {
            return attachments.GetOrCreateValue(model);
        }
    }
}
