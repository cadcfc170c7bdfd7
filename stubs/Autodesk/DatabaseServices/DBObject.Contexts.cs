// Stand-in for Autodesk.AutoCAD.DatabaseServices.DBObject (continued): the annotation scales an annotative object
// is shown at.
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class DBObject
    {
        private readonly List<ObjectContext> contexts = new List<ObjectContext>();

        public void AddContext(ObjectContext context)
        {
            if (!contexts.Contains(context)) contexts.Add(context);
        }
    }
}
