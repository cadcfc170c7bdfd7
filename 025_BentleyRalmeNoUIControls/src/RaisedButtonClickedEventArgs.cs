/*
 * Event data that carries the integer tag of a clicked raised button, set at construction and
 * read-only afterwards.
 */
using System;

namespace Bentley.RalmeNo.UI.Controls
{
    public class RaisedButtonClickedEventArgs : EventArgs
    {
        private int m_raisedButtonTag;
        
        public RaisedButtonClickedEventArgs(int newRaisedButtonTag)
        {
            m_raisedButtonTag = newRaisedButtonTag;
        }

        public  int RaisedButtonTag
        {
            get
            { 
                return m_raisedButtonTag;
            }
        }

    }
}
