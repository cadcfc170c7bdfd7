/*
 * Declares an abstract embedded named entity that maps a curve radius to a cant value, leaving the
 * mapping to subclasses.
 */
using Bentley.GeometryNET;
using Bentley.RalmeNo.Geometry;
using Bentley.Civil.LinearElement;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.GeometryModel.Rail
    {
    public abstract class CantTableBase : NamedEntityEmbedded
        {
        public abstract double GetCantForRadius(double radius);

        public CantTableBase()
            {
            }
        }
    }
