// Stand-in for the host's model (Bentley.DgnPlatformNET.DgnModel), a view of the stand-in's ModelData.
using Bentley.Host;

namespace Bentley.DgnPlatformNET
{
    public class DgnModel : DgnModelRef
    {
        internal DgnModel(ModelData data) : base(data)
        {
            Data = data;
        }

        internal ModelData Data { get; }

        public ModelInfo GetModelInfo()
        {
            return new ModelInfo(Data);
        }

        /// <summary>The model's name.</summary>
        public string ModelName
        {
            get { return Data.Name; }
        }

        /// <summary>Whether the model is three-dimensional.</summary>
        public bool Is3d
        {
            get { return Data.Is3D; }
        }

        public DgnModelType ModelType
        {
            get { DgnModelType type; return System.Enum.TryParse(Data.Type, true, out type) ? type : DgnModelType.Normal; }
        }

        /// <summary>The model's design file.</summary>
        public DgnFile GetDgnFile()
        {
            return new DgnFile(Data.Design);
        }

        public FileLevelCache GetFileLevelCache()
        {
            return new FileLevelCache(Data.Design);
        }

        /// <summary>Takes the model's settings; the stand-in's model info is the model's own, so they are set already.</summary>
        public StatusInt SetModelInfo(ModelInfo modelInfo)
        {
            return StatusInt.Success;
        }

        /// <summary>Keeps the model's settings; the stand-in's models hold them in memory already.</summary>
        public StatusInt SaveModelSettings()
        {
            return StatusInt.Success;
        }

        public ModelElementsCollection GetElements()
        {
            return new ModelElementsCollection(Data);
        }

        /// <summary>The model's element of that id; null when it has none.</summary>
        public Elements.Element FindElementById(ElementId id)
        {
            ElementData element = Data.Elements.Find(e => e.Id == (long)id);
            return element == null ? null : Elements.Element.FromData(element);
        }
    }
}
