/*
 * Keeps a list of interval markers for an entity tied to a 2D linear entity. Each marker is an On
 * or Off point with a position, a tag, an interval index and an extend type. Markers enter through
 * AddInterval or are built field by field by index-based setters, which insert a blank marker when
 * the index is at the end of the list. Lookups scan the list in order and match on tag, exact
 * position, distance along the linear entity, or interval index, combined with the marker type: On
 * markers serve as begin points and Off markers as end points. The linear entity is reached
 * through an object holder and supplies both the rule used for tag allocation and the full
 * parameter span returned for end tag -2.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Geometry;

// This class defines markers at specific positions along the alignment. 
// How a corridor uses this depends on the templates, target, and corridor rules.

namespace Bentley.RalmeNo.GeometryModel
{
    internal sealed class IntervalDefinition : Entity
    {
        /// <summary>
        /// Filled in lazily by Log on first access, so no logger is created for instances that
        /// never log.
        /// </summary>
        private Bentley.Logging.ILogger m_logger;

        // logging 
        private Bentley.Logging.ILogger Log
        {
            get
            {
                if (m_logger == null)
                {
                    // The logger name is the full runtime type name, including the namespace.
                    m_logger = Bentley.ECSystem.Logging.LoggerManager.CreateLogger (this.GetType().ToString());
                }
                return m_logger;
            }
        }

        public enum IntervalMarkerType
        {
            On = 0, // marker of non-zero thickness (is on) to the next marker position
            Off = 1  // marker of zero thickness (is off) to the next marker position
        };

        internal static IntervalDefinition Create()
        {
            return new IntervalDefinition();
        }

        internal IEnumerable<IntervalMarker> Intervals
        {
            get { return m_intervalMarkerList; }
        }

        internal int IntervalCount
        {
            get { return m_intervalMarkerList.Count; }
        }

        internal int NextAvailableTagId
        {
            // When the base linear entity has a rule, that rule decides the tag. Otherwise the tag
            // is one above the largest tag in the list: tags 1, 4, 2 give 5, and an empty list
            // gives 1. Because the scan starts from 0, negative tags never lower the result.
            get
            {
                IntervalDefinitionRule rule = Rule;
                if (rule != null)
                    return rule.NextAvailableTagId;

                // Oops we need to generate here
                int largestTagIndex = 0;
                foreach (IntervalMarker marker in m_intervalMarkerList)
                    largestTagIndex = Math.Max (largestTagIndex, marker.MarkerTag);
                largestTagIndex++;
                return largestTagIndex;
            }
        } // NextAvailableTagId

        /// <summary>
        /// A marker counts as a duplicate only when both its exact floating-point position and its
        /// type match an existing marker. Tags are not compared, so two markers with different tags
        /// but the same position and type cannot both be added.
        /// </summary>
        internal int AddInterval(IntervalMarker interval)
        {
            // Disallow a marker that has the same position and type as another marker
            bool exists = false;
            foreach (IntervalMarker marker in m_intervalMarkerList)
            {
                exists = marker.Position == interval.Position && marker.MarkerType == interval.MarkerType;
                if (exists)
                    break;
            }

            if (!exists)
                m_intervalMarkerList.Add(interval);

            // The value is read after the check, so when the marker was added it is the new
            // marker's index.
            return m_intervalMarkerList.Count - 1;
        }

        /// <summary>
        /// Clears every marker but leaves the holder and its linear entity untouched.
        /// </summary>
        internal void CleanupIntervals() { m_intervalMarkerList.Clear(); }

        /// <summary>
        /// List.RemoveAt throws ArgumentOutOfRangeException for an index outside 0..Count-1.
        /// </summary>
        internal void RemoveIntervalAt(int index) { m_intervalMarkerList.RemoveAt(index); }

        /// <summary>
        /// The list indexer throws ArgumentOutOfRangeException for an index outside 0..Count-1.
        /// </summary>
        internal IntervalMarker GetIntervalMarker(int index)
        {
            return m_intervalMarkerList[index];
        }

        /// <summary>
        /// Returns the first marker in list order with this tag, whichever its type. Returns null
        /// when no marker has the tag.
        /// </summary>
        internal IntervalMarker GetIntervalMarkerByTag (int tag)
        {
            foreach (IntervalMarker marker in m_intervalMarkerList)
            {
                if (tag == marker.MarkerTag)
                    return marker;
            }
            return null;
        } // GetIntervalMarkerByTag


        /// <summary>
        /// Tag -1 returns 0.0 without searching. A tag with no On marker also yields 0.0, so the
        /// result alone cannot tell a marker at 0.0 from a failed match.
        /// </summary>
        internal double GetBeginPositionByTag(int tag)
        {
            if (tag == -1)
                return 0.0;

            foreach (IntervalMarker marker in m_intervalMarkerList)
            {
                if (tag == marker.MarkerTag && marker.MarkerType == IntervalMarkerType.On)
                    return marker.Position;
            }
            return 0.0;
        }
        /// <summary>
        /// Tag -2 returns the base geometry's ParameterDifference, in the same parameter units as
        /// marker positions. A missing linear entity, or a tag with no Off marker, yields 0.0.
        /// </summary>
        internal double GetEndPositionByTag(int tag)
        {
            if (tag == -2)
            {
                LinearEntity2d linearEntity = BaseLinearEntity2d;
                if (linearEntity == null)
                    return 0.0;
                return linearEntity.BaseGeometry.ParameterDifference;
            }

            foreach (IntervalMarker marker in m_intervalMarkerList)
            {
                if (tag == marker.MarkerTag && marker.MarkerType == IntervalMarkerType.Off)
                    return marker.Position;
            }
            return 0.0;
        }

        /// <summary>
        /// Same matching as GetBeginPositionByTag, but returns the marker itself, or null when
        /// nothing matches.
        /// </summary>
        internal IntervalMarker GetBeginIntervalMarkerByTag(int tag)
        {
            foreach (IntervalMarker marker in m_intervalMarkerList)
            {
                if (tag == marker.MarkerTag && marker.MarkerType == IntervalMarkerType.On)
                    return marker;
            }
            return null;
        }

        /// <summary>
        /// Returns the first Off marker with this tag, or null; unlike GetEndPositionByTag there is
        /// no special case for -2.
        /// </summary>
        internal IntervalMarker GetEndIntervalMarkerByTag(int tag)
        {
            foreach (IntervalMarker marker in m_intervalMarkerList)
            {
                if (tag == marker.MarkerTag && marker.MarkerType == IntervalMarkerType.Off)
                    return marker;
            }
            return null;
        }

        /// <summary>
        /// Uses exact double equality, so a position that differs only by rounding from the stored
        /// value finds nothing.
        /// </summary>
        internal IntervalMarker GetStartIntervalMarkerByPosition(double position)
        {
            foreach (IntervalMarker marker in m_intervalMarkerList)
            {
                if (position == marker.Position && marker.MarkerType == IntervalMarkerType.On)
                    return marker;
            }
            return null;
        }
        /// <summary>
        /// Marker positions are parameters, so each On marker is converted to a distance along the
        /// base geometry before the comparison, and the first one strictly within tol wins. For
        /// example, a marker at distance 10.02 matches distance 10 with tol 0.05 but not with tol
        /// 0.02. Returns null when there is no linear entity.
        /// </summary>
        internal IntervalMarker GetStartIntervalMarkerByDistance(double distance, double tol)
        {
            LinearEntity2d linearEntity = BaseLinearEntity2d;
            if (linearEntity == null)
                return null;

            foreach (IntervalMarker marker in m_intervalMarkerList)
            {
                if (marker.MarkerType == IntervalMarkerType.On &&
                    Math.Abs(linearEntity.BaseGeometry.GetDistanceFromParameter(marker.Position) - distance) < tol)
                    return marker;
            }
            return null;
        }
        /// <summary>
        /// The Off counterpart of GetStartIntervalMarkerByPosition, again using exact equality.
        /// </summary>
        internal IntervalMarker GetEndIntervalMarkerByPosition(double position)
        {
            foreach (IntervalMarker marker in m_intervalMarkerList)
            {
                if (position == marker.Position && marker.MarkerType == IntervalMarkerType.Off)
                    return marker;
            }
            return null;
        }

        /// <summary>
        /// Same conversion as GetStartIntervalMarkerByDistance, applied to Off markers.
        /// </summary>
        internal IntervalMarker GetEndIntervalMarkerByDistance(double distance, double tol)
        {
            LinearEntity2d linearEntity = BaseLinearEntity2d;
            if (linearEntity == null)
                return null;

            foreach (IntervalMarker marker in m_intervalMarkerList)
            {
                if (marker.MarkerType == IntervalMarkerType.Off &&
                    Math.Abs(linearEntity.BaseGeometry.GetDistanceFromParameter(marker.Position) - distance) < tol)
                    return marker;
            }
            return null;
        }

        /// <summary>
        /// Markers made by the public constructor carry IntervalIndex -1 and markers from Create
        /// carry 0 until they are assigned an index.
        /// </summary>
        internal IntervalMarker GetStartIntervalMarkerByIndex(int index)
        {
            foreach (IntervalMarker marker in m_intervalMarkerList)
            {
                if (index == marker.IntervalIndex && marker.MarkerType == IntervalMarkerType.On)
                    return marker;
            }
            return null;
        } // GetStartIntervalMarkerByIndex

        internal IntervalMarker GetEndIntervalMarkerByIndex(int index)
        {
            foreach (IntervalMarker marker in m_intervalMarkerList)
            {
                if (index == marker.IntervalIndex && marker.MarkerType == IntervalMarkerType.Off)
                    return marker;
            }
            return null;
        } // GetEndIntervalMarkerByIndex

        /// <summary>
        /// Returns the same value as IntervalCount.
        /// </summary>
        internal int IntervalMarkersCount
        {
            get { return m_intervalMarkerList.Count; }
        }

        /// <summary>
        /// If index is at or past Count, a new marker is inserted at index, starting as On at
        /// position 0.0 with tag 1, interval index 0 and ExtendType.None. List.Insert accepts only
        /// index == Count there and throws ArgumentOutOfRangeException for anything larger. The
        /// five setters therefore build the list one index at a time, and the first setter called
        /// for an index creates the marker that the others then update.
        /// </summary>
        internal void SetIntervalMarkerPosition(int index, double position)
        {
            IntervalMarker marker = null;
            if (index >= m_intervalMarkerList.Count)
            {
                marker = IntervalMarker.Create();
                m_intervalMarkerList.Insert(index, marker);
            }
            else
                marker = m_intervalMarkerList[index];

            marker.Position = position;
        }

        /// <summary>
        /// Creates the marker at the end in the same way as SetIntervalMarkerPosition.
        /// </summary>
        internal void SetIntervalMarkerType(int index, IntervalMarkerType type)
        {
            IntervalMarker marker = null;
            if (index >= m_intervalMarkerList.Count)
            {
                marker = IntervalMarker.Create();
                m_intervalMarkerList.Insert(index, marker);
            }
            else
                marker = m_intervalMarkerList[index];
            marker.MarkerType = type;
        }

        /// <summary>
        /// Tags written here are not checked against existing tags.
        /// </summary>
        internal void SetIntervalMarkerTag(int index, int markerTag)
        {
            IntervalMarker marker = null;
            if (index >= m_intervalMarkerList.Count)
            {
                marker = IntervalMarker.Create();
                m_intervalMarkerList.Insert(index, marker);
            }
            else
                marker = m_intervalMarkerList[index];
            marker.MarkerTag = markerTag;
        }

        /// <summary>
        /// Works like the other setters; only IntervalIndex changes.
        /// </summary>
        internal void SetIntervalMarkerIntervalIndex(int index, int intervalIndex)
        {
            IntervalMarker marker = null;
            if (index >= m_intervalMarkerList.Count)
            {
                marker = IntervalMarker.Create();
                m_intervalMarkerList.Insert(index, marker);
            }
            else
                marker = m_intervalMarkerList[index];
            marker.IntervalIndex = intervalIndex;
        }

        /// <summary>
        /// Works like the other setters; only ExtendType changes.
        /// </summary>
        internal void SetIntervalMarkerIntervalExtensionType(int index, ExtendType extensionType)
        {
            IntervalMarker marker = null;
            if (index >= m_intervalMarkerList.Count)
            {
                marker = IntervalMarker.Create();
                m_intervalMarkerList.Insert(index, marker);
            }
            else
                marker = m_intervalMarkerList[index];
            marker.ExtendType = extensionType;
        }
        /// <summary>
        /// Starts out as an empty holder; until a LinearEntity2d is stored in it, Rule and
        /// BaseLinearEntity2d return null.
        /// </summary>
        internal IObjectHolder BaseLinearEntity2dHolder { get; set; } = new ObjectHolder();

        /// <summary>
        /// Returns null when there is no base entity, which makes NextAvailableTagId fall back to
        /// scanning the markers.
        /// </summary>
        internal IntervalDefinitionRule Rule
        {
            get
            {
                LinearEntity2d baseLinearEntity2d = BaseLinearEntity2d;
                if (baseLinearEntity2d == null)
                    return null;
                return baseLinearEntity2d.IntervalDefinitionRule;
            }
        }

        internal LinearEntity2d BaseLinearEntity2d
        {
            get
            {
                // The as cast gives null both for an empty reference and for an object that is not
                // a LinearEntity2d.
                return BaseLinearEntity2dHolder.ObjectReference as LinearEntity2d;
            }
        }

        /// <summary>
        /// Runs the base checks first and then logs an entry when the holder does not resolve to a
        /// LinearEntity2d.
        /// </summary>
        protected override void CheckIntegrity (ModelIntegrityReport report)
        {
            base.CheckIntegrity (report);

            if (BaseLinearEntity2d == null)
                report.AddLog (true, this, " : Missing linear entity 2d");
        } // CheckIntegrity

        /// <summary>
        /// Markers stay in insertion order; nothing in IntervalDefinition sorts them, so every
        /// lookup returns the first match in that order.
        /// </summary>
        private List<IntervalMarker> m_intervalMarkerList = new List<IntervalMarker>();
    }

    // Keep interval markers sorted as much as possible.
    internal sealed class IntervalMarker : IComparable <IntervalMarker>
    {
        /// <summary>
        /// These defaults are the values that Create and the index-based setters start from.
        /// </summary>
        private IntervalDefinition.IntervalMarkerType m_type = IntervalDefinition.IntervalMarkerType.On; // on or off
        private double m_position = 0.0;   // position along base path to start of marker
        private int m_intervalIndex = 0;        // interval index
        private int m_markerTag = 1;      // identifier used by corridor rule to customize parts
        private ExtendType m_extendType = ExtendType.None;     // what operation to do beyond this marker

        /// <summary>
        /// Being private, this constructor leaves Create and the four-argument constructor as the
        /// only ways to build a marker.
        /// </summary>
        private IntervalMarker()
        {            
            // don't allow
        }

        internal static IntervalMarker Create()
        {
            return new IntervalMarker();
        }

        /// <summary>
        /// Sets the interval index to -1, whereas Create leaves it at 0.
        /// </summary>
        public IntervalMarker (double position, IntervalDefinition.IntervalMarkerType markerType, int markerTag, ExtendType extendType)
        {
            m_type = markerType;
            m_position = position;
            m_markerTag = markerTag;
            m_intervalIndex = -1;
            m_extendType = extendType;
        }

        // start position measured from start of alignment along base description of the curve (2d linear entity)
        public double Position
        {
            get { return m_position; }
            internal set { m_position = value; }
        }

        public int IntervalIndex
        {
            get { return m_intervalIndex; }
            internal set { m_intervalIndex = value; }
        }

        // Get and set the marker type (on or off)
        public IntervalDefinition.IntervalMarkerType MarkerType
        {
            get { return m_type; }
            internal set { m_type = value; }
        }
        // Get and set the interval marker tag
        public int MarkerTag
        {
            get { return m_markerTag; }
            internal set { m_markerTag = value; }
        }
        // Get and set the extend type
        public ExtendType ExtendType
        {
            get { return m_extendType; }
            internal set { m_extendType = value; }
        }

        /// <summary>
        /// Orders markers by position, then Off before On, then by ascending tag. For example, an
        /// Off marker and an On marker both at 5.0 sort Off first, and two On markers at 5.0 with
        /// tags 3 and 2 sort tag 2 first. Accessing other.m_position throws NullReferenceException
        /// when other is null.
        /// </summary>
        public int CompareTo(IntervalMarker other)
        {
            if (m_position < other.m_position)
                return (-1);

            if (m_position > other.m_position)
                return 1;

            if (MarkerType == IntervalDefinition.IntervalMarkerType.Off && other.MarkerType == IntervalDefinition.IntervalMarkerType.On)
                return (-1);

            if (MarkerType == IntervalDefinition.IntervalMarkerType.On && other.MarkerType == IntervalDefinition.IntervalMarkerType.Off)
                return 1;

            if (MarkerTag < other.MarkerTag)
                return -1;

            if (MarkerTag > other.MarkerTag)
                return 1;

            // Zero only when position, type and tag are all equal; interval index and extend type
            // do not affect the order.
            return 0;
        }
    }
}
