using DistanceDefinitionMethod = Bentley.RalmeNo.GeometryModel.SDK.DistanceDefinition.DistanceDefinitionMethod;

namespace Bentley.RalmeNo.GeometryModel.SDK
    {
    /// <summary>This is a class to specify distance along the horizontal for a corridor element.</summary>
    public class DistanceDefinitionInfo
        {
        /// <summary>The start method determines the starting distance and how to interpret it. This is combined with the StartParam and affects the starting distance.</summary>
        public DistanceDefinitionMethod StartMethod;
        /// <summary>The end method determines the end distance and how to interpret it. This is combined with the EndParam and affects the end distance.</summary>
        public DistanceDefinitionMethod EndMethod;
        /// <summary>The start distance of the element.</summary>
        public double StartDistance;
        /// <summary>The end distance of the element.</summary>
        public double EndDistance;
        /// <summary>Initializes a new instance of the <see cref="DistanceDefinitionInfo"/> class with the given start and end methods and distances.</summary>
        /// <param name="startMethod">The method that determines the start distance.</param>
        /// <param name="startDistance">The start distance of the element.</param>
        /// <param name="endMethod">The method that determines the end distance.</param>
        /// <param name="endDistance">The end distance of the element.</param>
        public DistanceDefinitionInfo (DistanceDefinitionMethod startMethod, double startDistance, DistanceDefinitionMethod endMethod, double endDistance)
            {
            // Every field first gets a default and is then overwritten by the arguments, so the
            // result equals the arguments.
            StartMethod = DistanceDefinitionMethod.EntireElement;
            EndMethod = DistanceDefinitionMethod.EntireElement;
            StartDistance = 0.0;
            EndDistance = 0.0;
            StartMethod = startMethod;
            StartDistance = startDistance;
            EndDistance = endDistance;
            EndMethod = endMethod;
            }

        /// <summary>Initializes a new instance of the <see cref="DistanceDefinitionInfo"/> class with only start and end distance are provided by the user.</summary>
        /// <param name="startDistance">The start distance of the element.</param>
        /// <param name="endDistance">The end distance of the element.</param>
        public DistanceDefinitionInfo (double startDistance, double endDistance)
            {
            StartMethod = DistanceDefinitionMethod.EntireElement;
            EndMethod = DistanceDefinitionMethod.EntireElement;
            StartDistance = 0.0;
            EndDistance = 0.0;

            // Both methods become GivenDistance. For example, (10.0, 250.0) gives a range from 10
            // to 250 with both ends taken as given distances.
            StartDistance = startDistance;
            EndDistance = endDistance;
            StartMethod = DistanceDefinitionMethod.GivenDistance;
            EndMethod = DistanceDefinitionMethod.GivenDistance;
            }
        }
    }
