using Bentley.RalmeNo.Modeling.Exceptions;
using Bentley.Civil.Roadway.Common;
using Bentley.Civil.Roadway.Geometry;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// Provides parameters necessary to describe how to offset elements over the course of a corridor profile (e.g. curbs, etc)
    /// </summary>
    public class SlopeOffsetDefinition
        {
        #region Constructors

        /// <summary>
        /// An empty definition; does not create a valid definition
        /// </summary>
        public SlopeOffsetDefinition()
            {
            }

        /// <summary>
        /// Constructs a slope offset definition based on start and end slopes, using the crossfall methodology.
        /// </summary>
        /// <param name="startSlope">The desired start slope.</param>
        /// <param name="endSlope">The desired end slope.</param>
        public SlopeOffsetDefinition(SlopeEntry startSlope, SlopeEntry endSlope)
            {
            // Only the slope pair and the method are replaced here; any vertical offsets already
            // held stay in their fields, and the method flag alone decides which pair is read.
            m_startSlope = startSlope;
            m_endSlope = endSlope;
            m_slopeOffsetDefinitionMethod = SlopeOffsetDefinitionMethod.Crossfall;
            }

        /// <summary>
        /// Constructs a slope offset definition based on start and end offsets, using the vertical offset methodology.
        /// </summary>
        /// <param name="startOffset">The desired vertical offset applied to the start station.</param>
        /// <param name="endOffset">The desired vertical offset applied to the end station.</param>
        public SlopeOffsetDefinition(DeltaZEntry startOffset, DeltaZEntry endOffset)
            {
            // Only the offset pair and the method are replaced; any slopes already held stay in
            // their fields but are left unused while the method is VerticalOffset.
            m_startVerticalOffset = startOffset;
            m_endVerticalOffset = endOffset;
            m_slopeOffsetDefinitionMethod = SlopeOffsetDefinitionMethod.VerticalOffset;
            }

        #endregion

        #region Properties

        /// <summary>
        /// Callers must check this before reading a pair, because the pair of the other method can
        /// be null or left over from an earlier call.
        /// </summary>
        internal SlopeOffsetDefinitionMethod SlopeOffsetMethod { get { return m_slopeOffsetDefinitionMethod; } }
        internal SlopeEntry StartSlope { get { return m_startSlope; } }
        internal SlopeEntry EndSlope { get { return m_endSlope; } }
        internal DeltaZEntry StartOffset { get { return m_startVerticalOffset; } }
        internal DeltaZEntry EndOffset { get { return m_endVerticalOffset; } }

        #endregion

        #region Public methods

        /// <summary>
        /// Sets up the slope offset definition to use the crossfall methodology by defining start and end slopes.
        /// </summary>
        public void SetVariableOffsetByStartAndEndSlope(SlopeEntry startSlope, SlopeEntry endSlope)
            {
            // Switching back to Crossfall keeps the old vertical offsets, so a later switch by
            // method alone would revive them unchanged.
            m_startSlope = startSlope;
            m_endSlope = endSlope;
            m_slopeOffsetDefinitionMethod = SlopeOffsetDefinitionMethod.Crossfall;
            }

        /// <summary>
        /// Sets up the slope offset definition to use the vertical offset methodology by defining start and end offsets.
        /// </summary>
        public void SetVariableOffsetByStartAndEndOffset(DeltaZEntry startOffset, DeltaZEntry endOffset)
            {
            // Switching to VerticalOffset keeps the old slopes; the two calls can alternate
            // freely, and the last call made decides the method.
            m_startVerticalOffset = startOffset;
            m_endVerticalOffset = endOffset;
            m_slopeOffsetDefinitionMethod = SlopeOffsetDefinitionMethod.VerticalOffset;
            }
        #endregion

        #region Private members
        SlopeEntry m_startSlope;
        SlopeEntry m_endSlope;
        DeltaZEntry m_startVerticalOffset;
        DeltaZEntry m_endVerticalOffset;

        /// <summary>
        /// With the empty constructor the method reads VerticalOffset while both offsets are still
        /// null, so the definition is unusable until one of the setters runs.
        /// </summary>
        SlopeOffsetDefinitionMethod m_slopeOffsetDefinitionMethod = SlopeOffsetDefinitionMethod.VerticalOffset;
        #endregion
        }
    }
