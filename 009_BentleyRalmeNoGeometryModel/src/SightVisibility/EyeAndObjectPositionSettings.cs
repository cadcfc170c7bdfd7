using System;

namespace Bentley.RalmeNo.GeometryModel.SightVisibility
{
    /// <summary>
    /// Object that contains information for displaying the eye and object position settings 
    /// </summary>
    public class EyeAndObjectPositionSettings
    {
        #region Variables
        /// <summary>
        /// All three members are created up front, so the getters never return null on a new
        /// instance.
        /// </summary>
        EyePositionSettings m_eyePosition = new EyePositionSettings();
        ObjectPositionSettings m_objPosition = new ObjectPositionSettings();
        StandardVariablesOptions m_standardVariables = new StandardVariablesOptions();
        #endregion
        public EyeAndObjectPositionSettings()
        { }

        #region Properties
        /// <summary>
        /// Gets the eye position
        /// </summary>
        public EyePositionSettings EyePositionSettings
        {
            get { return m_eyePosition; }
            // Only this assembly may replace the eye and object settings. Outside callers change
            // them through the returned objects.
            internal set { m_eyePosition = value; }
        }
        /// <summary>
        /// Gets object position
        /// </summary>
        public ObjectPositionSettings ObjectPositionSettings
        {
            get { return m_objPosition; }
            internal set { m_objPosition = value; }
        }
        /// <summary>
        /// Gets standard variable
        /// </summary>
        public StandardVariablesOptions StandardVariableOptions
        {
            get { return m_standardVariables; }
            // Unlike the two position settings, this setter is public and accepts null.
            set { m_standardVariables = value; }

        }
        #endregion
    }
}
