// Stand-in for the host's named groups of a model (Bentley.DgnPlatformNET.NamedGroupCollection).
namespace Bentley.DgnPlatformNET
{
    public class NamedGroupCollection
    {
        private readonly DgnModel model;

        public NamedGroupCollection(DgnModel model)
        {
            this.model = model;
        }

        /// <summary>The group of this name written to the model's file, or null.</summary>
        public NamedGroup FindByName(string name)
        {
            return NamedGroup.Read(model, name);
        }
    }
}
