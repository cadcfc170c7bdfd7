using Bentley.RalmeNo.Graphics;

namespace Bentley.RalmeNo.CadSystem
    {
    /// <summary>
    /// ACSManager allows to turn auxiliary coordintes on/off as well as to set/remove specific ACS system as active.
    /// </summary>
    public interface IACSManager
        {
        /// <summary>
        /// Set this auxiliary coordinates syestem active for the given view.
        /// </summary>
        /// <param name="auxCoordSystem">ACS system to be set active.</param>
        /// <param name="viewport">the view on which the auxiliary coordsystem is set active</param>
        void SetActive (IAuxiliaryCoordinatesSystem auxCoordSystem, IViewport viewport);

        /// <summary>
        /// Removes the current ACS as an active aux coord system. 
        /// </summary>
        /// <param name="auxCoordSystem">ACS system to be removed as active.</param>
        /// <param name="viewport">the view on which the auxiliary coordsystem is removed.</param>
        void RemoveAsActive (IAuxiliaryCoordinatesSystem auxCoordSystem, IViewport viewport);
        }
    }
