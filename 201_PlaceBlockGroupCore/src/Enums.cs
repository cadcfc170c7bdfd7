using System;
using System.Linq;

namespace PlaceBlockGroupCore
{
    /// <summary>
    /// These flags come from substring tests on the stored setting text, not from an enum. More
    /// than one can be true at once, and all are false if no text matches.
    /// </summary>
    public static class JustificationBlockType
    {
        /// <summary>
        /// Block property upstream.
        /// </summary>
        public static bool IsUpstreamBlock
        {
            // A null setting throws here, because ToLower is called without a null check.
            get { return Properties.Settings.Default.userJustificationCell.ToLower().Contains("upstream"); }
        }

        /// <summary>
        /// Block property downstream.
        /// </summary>
        public static bool IsDownstreamBlock
        {
            get { return Properties.Settings.Default.userJustificationCell.ToLower().Contains("downstream"); }
        }
    }

    /// <summary>
    /// EdgeType safe front end for getting property values.
    /// </summary>
    public static class JustificationEdgeType
    {
        /// <summary>
        /// Edge property upstream.
        /// </summary>
        public static bool IsUpstreamEdge
        {
            get { return Properties.Settings.Default.userJustificationEdge.ToLower().Contains("upstream"); }
        }

        /// <summary>
        /// Edge property origin.
        /// </summary>
        public static bool IsOrigin
        {
            // Upstream, origin and downstream are tested separately. A value containing two of
            // these words sets both flags.
            get { return Properties.Settings.Default.userJustificationEdge.ToLower().Contains("origin"); }
        }

        /// <summary>
        /// Edge property downstream.
        /// </summary>
        public static bool IsDownstreamEdge
        {
            get { return Properties.Settings.Default.userJustificationEdge.ToLower().Contains("downstream"); }
        }
    }

    /// <summary>
    /// SpacingStyle, name sakes, from RegEn fame.  Many types.
    /// </summary>
    public static class SpacingStyle
    {
        /// <summary>
        /// Regular Enum - RegEn.  Property is Once.
        /// </summary>
        public static bool IsOnce
        {
            get { return Properties.Settings.Default.userSpacingStyle.ToLower().Contains("once"); }
        }

        /// <summary>
        /// Regular Enum - RegEn.  Property is Increment.
        /// </summary>
        public static bool IsIncrement
        {
            get { return Properties.Settings.Default.userSpacingStyle.ToLower().Contains("increment"); }
        }
        
        /// <summary>
        /// Regular Enum - RegEn.  Property is End Points.
        /// </summary>
        public static bool IsEndPoints
        {
            get { return Properties.Settings.Default.userSpacingStyle.ToLower().Contains("end points"); }
        }

        /// <summary>
        /// Regular Enum - RegEn.  Property is Even.
        /// </summary>
        public static bool IsEven
        {
            // "even" is a plain substring test, so any setting text containing those letters also
            // sets this flag.
            get { return Properties.Settings.Default.userSpacingStyle.ToLower().Contains("even"); }
        }

        /// <summary>
        /// Regular Enum - RegEn.  Property is Max Spacing.
        /// </summary>
        public static bool IsMaxSpacing
        {
            // The multi-word styles match only with one space between the words, after
            // lowercasing.
            get { return Properties.Settings.Default.userSpacingStyle.ToLower().Contains("max spacing"); }
        }

        /// <summary>
        /// Regular Enum - RegEn.  Property is Each Vertex.
        /// </summary>
        public static bool IsVertex
        {
            get { return Properties.Settings.Default.userSpacingStyle.ToLower().Contains("each vertex"); }
        }
    }
}
