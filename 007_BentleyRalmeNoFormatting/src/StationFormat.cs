namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// The format of a station (IStationFormatSettings.StationFormat holds it as an integer).
    /// </summary>
    public enum StationFormat
        {
        /// <summary>The station is given with its equation name (IStationFormatSettings.EquationValue).</summary>
        Equation,

        /// <summary>The station is the distance along the alignment with its arcs measured by chord definition.</summary>
        ChordDefinition
        }
    }
