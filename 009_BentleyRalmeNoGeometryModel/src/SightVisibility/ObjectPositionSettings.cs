namespace Bentley.RalmeNo.GeometryModel.SightVisibility
{
    /// <summary>
    ///   Options that contain information for displaying the object position
    /// </summary>
    public class ObjectPositionSettings : PositionSettings
    {
        /// <summary>
        /// False by default. It is the only setting the object position has that the eye position
        /// lacks.
        /// </summary>
        private bool m_moveTarget;
        public bool MoveTarget
        {
            get { return m_moveTarget; }
            set { m_moveTarget = value; }
        }
        public ObjectPositionSettings():base()
        { }
    }
}
