// Stand-in for the host's handler of a parametric cell's model in a cell library
// (Bentley.DgnPlatformNET.DgnComponentDefinitionHandler; 216_Signals makes its mast-arm cell definition so). A library
// cell is parametric when its library holds the file property "ParametricCell:<cell>" = "<label>=<default>;..." (its
// parameters); CreateCellDefinition copies that into the target file as its definition of the cell
// ("ParametricCellDefinition:<cell>", see ParametricCellDefinitionElement.FindByName).
using Bentley.Host;

namespace Bentley.DgnPlatformNET
{
    public class DgnComponentDefinitionHandler
    {
        internal const string LibraryPrefix = "ParametricCell:";
        private readonly ModelData model;

        private DgnComponentDefinitionHandler(ModelData model)
        {
            this.model = model;
        }

        public static DgnComponentDefinitionHandler GetForModel(DgnModel model)
        {
            return model == null ? null : new DgnComponentDefinitionHandler(model.Data);
        }

        public DgnComponentDefinitionModelHandler DefinitionModelHandler
        {
            get { return new DgnComponentDefinitionModelHandler(model); }
        }
    }

    public class DgnComponentDefinitionModelHandler
    {
        private readonly ModelData model;

        internal DgnComponentDefinitionModelHandler(ModelData model)
        {
            this.model = model;
        }

        /// <summary>Puts the cell's definition into the file; Error when the library cell has no parameters.</summary>
        public ParameterStatus CreateCellDefinition(DgnFile file)
        {
            string parameters;
            if (file == null || file.Data == null || model.Design == null
                || !model.Design.Properties.TryGetValue(DgnComponentDefinitionHandler.LibraryPrefix + model.Name, out parameters))
                return ParameterStatus.Error;
            file.Data.Properties[Elements.ParametricCellMembers.DefinitionPrefix + model.Name] = parameters;
            return ParameterStatus.Success;
        }
    }
}
