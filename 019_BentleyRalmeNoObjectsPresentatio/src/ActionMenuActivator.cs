namespace Bentley.RalmeNo.Objects.Presentation
{
    #region Using

    using Bentley.GeometryNET;
    using System.Collections.Generic;
    using System.Drawing;
    using System.Windows.Forms;

    #endregion

    /// <summary>
    /// Abstract class that displays action menus.
    /// </summary>
    public abstract class ActionMenuActivator
    {
        /// <summary>
        /// Display a specified set of actions.
        /// </summary>
        /// <param name="pt">Show at the point</param>
        /// <param name="actions">list of actions</param>
        public abstract void ShowActionMenu(System.Drawing.Point pt, System.Collections.Generic.List<InPlaceAction> actions);

        /// <summary>
        /// Closes the action menu if it is currently showing
        /// </summary>
        public abstract void CloseActionMenu();
    }
}
