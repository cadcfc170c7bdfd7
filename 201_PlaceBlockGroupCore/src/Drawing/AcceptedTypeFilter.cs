using Autodesk.AutoCAD.DatabaseServices;
using System;

namespace PlaceBlockGroupCore.Drawing
{
    /// <summary>
    /// What a path selection accepts: the entity types of TypeFilter (DXF type values) and, by
    /// AcceptedTypes, the civil object types beside them.
    /// </summary>
    public class AcceptedTypeFilter
    {
        [Flags]
        public enum TypeAccepted
        {
            None = 0,
            CivilAlignment = 1,
        }

        public TypedValue[] TypeFilter { get; set; }

        public TypeAccepted AcceptedTypes { get; set; }
    }
}
