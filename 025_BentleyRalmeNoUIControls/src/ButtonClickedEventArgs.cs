using System;

namespace Bentley.RalmeNo.UI.Controls
{
    /// <summary>
    /// ButtonClickedEventArgs - passed in the ButtonClicked event.
    /// </summary>
    public class ButtonClickedEventArgs : System.EventArgs
    {
        ButtonFunction m_buttonFunction;

        /// <summary>
        /// The button function is fixed at construction; the payload exposes no setter.
        /// </summary>
        public ButtonClickedEventArgs(ButtonFunction newButtonFunction)
            {
            m_buttonFunction = newButtonFunction;
            }
        
        #region Properties

        /// <summary>
        /// The button function of the button that was clicked to continue using the navigation elements.
        /// </summary>
        public ButtonFunction ButtonFunction
        {
            get{ return m_buttonFunction; }
        }


        #endregion
    }
}
