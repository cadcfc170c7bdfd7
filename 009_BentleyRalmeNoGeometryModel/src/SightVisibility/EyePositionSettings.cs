namespace Bentley.RalmeNo.GeometryModel.SightVisibility
{
    /// <summary>
    ///   Options that contain information for displaying the eye position
    /// </summary> 
    public class EyePositionSettings : PositionSettings
    {
        /// <summary>
        /// Adds nothing to PositionSettings. The separate type lets the eye settings be told apart
        /// from the object settings.
        /// </summary>
        public EyePositionSettings() : base()
        {
        }
    }
}
