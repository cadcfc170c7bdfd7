// Stand-in for the host's sheet definition of a model (Bentley.DgnPlatformNET.SheetDefinition): the sheet name and
// number of the stand-in's model, read and set in place.
using Bentley.Host;

namespace Bentley.DgnPlatformNET
{
    public class SheetDefinition
    {
        private readonly ModelData data;

        internal SheetDefinition(ModelData data)
        {
            this.data = data;
        }

        public string SheetName
        {
            get { return data.SheetName ?? data.Name; }
            set { data.SheetName = value; }
        }

        public uint SheetNumber
        {
            get { return data.SheetNumber; }
            set { data.SheetNumber = value; }
        }
    }
}
