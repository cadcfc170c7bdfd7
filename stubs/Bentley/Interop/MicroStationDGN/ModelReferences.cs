// Stand-in for the host's COM model collection (Bentley.Interop.MicroStationDGN.ModelReferences): the models of a design
// file, enumerated as ModelReference objects.
using System.Collections;
using System.Linq;
using Bentley.Host;

namespace Bentley.Interop.MicroStationDGN
{
    public class ModelReferences : global::MicroStationDGN.ModelReferences
    {
        private readonly DesignData design;

        internal ModelReferences(DesignData design)
        {
            this.design = design;
        }

        public int Count
        {
            get { return design.Models.Count; }
        }

        /// <summary>A model by its 1-based index or by its name.</summary>
        public ModelReference this[object IndexOrName]
        {
            get
            {
                string name = IndexOrName as string;
                ModelData model = name != null ? design.FindModel(name) : design.Models[System.Convert.ToInt32(IndexOrName) - 1];
                if (model == null)
                    throw new System.ArgumentException("No model " + name);
                return new ModelReference(model);
            }
        }

        /// <summary>A new model of the file (its name must be new), 3D or 2D, with the source model's units.</summary>
        public ModelReference Add(ModelReference SourceModel, string Name, string Description, MsdModelType Type, bool Is3D)
        {
            if (design.FindModel(Name) != null)
                throw new System.ArgumentException("A model named " + Name + " already exists");
            ModelData model = design.AddModel(Name);
            model.Description = Description ?? string.Empty;
            model.Is3D = Is3D;
            if (SourceModel != null)
                model.UorPerMaster = SourceModel.Data.UorPerMaster;
            model.Type = Type.ToString().Replace("msdModelType", string.Empty);
            return new ModelReference(model);
        }

        /// <summary>A new model (its name must be new) copied from a model of this file or another: units, description and elements.</summary>
        public ModelReference Copy(ModelReference Source, string NewName, string NewDescription)
        {
            if (design.FindModel(NewName) != null)
                throw new System.ArgumentException("A model named " + NewName + " already exists");
            ModelData model = design.AddModel(NewName);
            model.Type = Source.Data.Type;
            model.Description = NewDescription ?? string.Empty;
            model.CopyFrom(Source.Data);
            return new ModelReference(model);
        }

        public IEnumerator GetEnumerator()
        {
            return design.Models.Select(m => new ModelReference(m)).ToList().GetEnumerator();
        }
    }
}
