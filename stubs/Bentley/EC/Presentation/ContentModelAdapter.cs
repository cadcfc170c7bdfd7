// Stand-in for the host's content model (Bentley.EC.Presentation.ContentModelAdapter): rows (EC instances) and the columns
// of a content group; a cell is read and written through the column's accessor (a property name, or through a
// relationship "Relationship:index:Class.Property", the related instance being the row's instance of that class).
using System.Collections.Generic;
using System.Linq;
using Bentley.ECObjects.Instance;

namespace Bentley.EC.Presentation
{
    public abstract class ContentModelAdapter
    {
        protected ContentModelAdapter(ContentGroup contentGroup)
        {
            ContentGroup = contentGroup;
        }

        public ContentGroup ContentGroup { get; }

        /// <summary>The instances shown as rows.</summary>
        public abstract IList<IECInstance> Rows { get; }

        /// <summary>The value the row's instance holds for the column; null when it has none.</summary>
        public IECPropertyValue GetCell(int row, FieldDisplayInfo field)
        {
            IECInstance instance = Rows[row];
            string accessor = field.Accessor ?? field.Name;
            int colon = accessor.LastIndexOf(':');
            if (colon >= 0)
                accessor = accessor.Substring(colon + 1).Split('.').Last();
            return instance.GetPropertyValue(accessor);
        }
    }
}
