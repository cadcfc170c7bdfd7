namespace Bentley.RalmeNo.Objects.Presentation
{
    #region Using

    using System;

    #endregion

    /// <summary>
    /// This class represents the value of intrinsic enumerated types
    /// </summary>
    public class IntrinsicValueHolder
    {
        /// <summary>
        /// Text shown in lists; ToString returns it so list controls display the label.
        /// </summary>
        string m_label;
        /// <summary>
        /// The underlying value the label stands for.
        /// </summary>
        object m_entry;

        /// <summary>
        /// Create the intrinsic value holder.
        /// </summary>
        /// <param name="label">Display value</param>
        /// <param name="entry">Entry</param>
        public IntrinsicValueHolder(string label, object entry)
        {
            m_label = label;
            m_entry = entry;
        }

        /// <summary>
        /// Get the label of this object.
        /// </summary>
        public string Label
        {
            get { return m_label; }
        }

        /// <summary>
        /// Get the entry of this object.
        /// </summary>
        public object Entry
        {
            get { return m_entry; }
        }

        /// <summary>
        ///  Get the label for this object.
        /// </summary>
        /// <returns>Display String for this intrinsic value holder</returns>
        public override string ToString()
        {
            return m_label;
        }
    }
}
