using Bentley.RalmeNo.Objects;
using System.Linq;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Geometry.ParametricCell;
using Bentley.RalmeNo.LinearGeometry.Regression;
using Bentley.Exceptions;
using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// This static class contains helper methods to use instances of <see cref="LinearElement"/>'s having sub-geometries with <see cref="GeometryTag"/>s attached. Those tagged sub-geometries can later be retrieved by doing a search with their tags. 
    /// </summary>
    public static class GeometryTagHelper
        {
        /// <summary>
        /// Returns a <see cref="IGeometryTagWriter"/> instance that can be used to write one or more <see cref="GeometryTag"/>s having corresponding geometry indexes.
        /// </summary>
        public static IGeometryTagWriter GetTagWriter ()
            {
            // Each call gives a separate document, so tags written through one writer never show
            // up in another's string.
            return new GeometryTagWriter ();
            }

        /// <summary>
        /// Returns a <see cref="IGeometryTagReader"/> instance that can be used to get a linear element that corresponds to a tag from an xml string.
        /// </summary>
        /// <param name="tagString">An xml string.</param>
        public static IGeometryTagReader GetTagReader (string tagString)
            {
            // The string is parsed at once, so malformed XML fails here rather than at lookup
            // time.
            return new GeometryTagReader (tagString);
            }
        }
    }
