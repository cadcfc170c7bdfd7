// Stand-in for members the host's EC schema has and the stand-in's IECSchema leaves out (Bentley.ECObjects.Schema): its
// display label (the name, where no label is set) and its number of classes. Given as extension members.
using System.Linq;

namespace Bentley.ECObjects.Schema
{
    public static class ECSchemaMembers
    {
        extension(IECSchema schema)
        {
            public string DisplayLabel
            {
                get { return schema.Name; }
            }

            public int ClassCount
            {
                get { return schema.GetClasses().Length; }
            }
        }
    }
}
