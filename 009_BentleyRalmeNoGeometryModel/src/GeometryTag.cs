using System;
using System.Collections.Generic;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.Logging;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// Some useful utilities for geometry tags
    /// </summary>
    public class GeometryTag
        {
        //This string is used to seperate the tag from child tags.
        private const string c_seperator = "^^";

        private string m_name;

        private string m_elementTag;
        private GeometryTag m_childTag;
        private CurveSetComponent m_curveSetComponent;

        /// <summary>
        /// Only this constructor rejects a name containing the separator; ToString and FromString
        /// split on it, so such a name would not survive a round trip.
        /// </summary>
        internal GeometryTag(string str)
            {
            m_name = str;

            // Throws NullReferenceException if str is null.
            if (m_name.IndexOf(c_seperator) != -1)
                throw new ArgumentException("Name can't contain '^^'");

            m_childTag = null;
            }

        internal GeometryTag(string str, GeometryTag childTag)
            {
            m_name = str;
            m_childTag = childTag;
            }

        internal GeometryTag(string str, string elementTag, GeometryTag childTag)
            {
            m_name = str;
            m_childTag = childTag;
            m_elementTag = elementTag;
            }

        internal GeometryTag(string str, string elementTag)
            {
            m_name = str;
            m_elementTag = elementTag;
            }

        /// <summary>
        /// Gets the name of the tag.
        /// </summary>
        internal string Name
            {
            get
                {
                return m_name;
                }
            }

        /// <summary>
        /// Get curve set component
        /// </summary>
        internal CurveSetComponent CurveSetComponent
            {
            get
                {
                // Returns the deepest child's component; a component stored on an outer tag is
                // ignored once a child exists.
                if (m_childTag != null)
                    {
                    return m_childTag.CurveSetComponent;
                    }
                return m_curveSetComponent;
                }
            }

        /// <summary>
        /// Gets element tag
        /// </summary>
        internal string ElementTag
            {
            get
                {
                string str = string.Empty;
                // Element tags are joined outer to inner with '-'; for example outer "A" over
                // child "B" gives "A-B", and an outer tag with no element tag just passes the
                // child's value through.
                if (m_childTag != null)
                    {
                    str = m_childTag.ElementTag;
                    }

                if (!string.IsNullOrEmpty(m_elementTag))
                    {
                    if (str != string.Empty)
                        {
                        str = m_elementTag + "-" + str;
                        }
                    else
                        {
                        str = m_elementTag;
                        }
                    }
                return str;
                }
            }

        /// <summary>
        /// Gets the root name of the tags.
        /// </summary>
        internal string RootName
            {
            get
                {
                // The root name is the name of the innermost tag in the chain.
                if (m_childTag != null)
                    {
                    return m_childTag.RootName;
                    }

                return Name;
                }
            }

        internal GeometryTag ChildTag
            {
            get
                {
                return m_childTag;
                }
            }

        /// <summary>
        /// Prints name (and children, if the exist)
        /// </summary>
        /// <returns></returns>
        public override string ToString()
            {
            // The element tag and curve set component are not written out, so they are lost when
            // the tag is rebuilt with FromString.
            if (m_childTag == null)
                {
                return m_name;
                }

            // Example: "X" with child "Y" with child "Z" gives "X^^Y^^Z".
            return m_name + c_seperator + m_childTag.ToString();
            }

        /// <summary>
        /// Returns a tag built for the given string (which was likely built from ToString)
        /// </summary>
        /// <param name="tag"></param>
        /// <returns></returns>
        internal static GeometryTag FromString(string tag)
            {
            // Splits at the first separator and recurses on the remainder, so "X^^Y^^Z" rebuilds
            // the chain X, Y, Z.
            int index = tag.IndexOf(c_seperator);
            if (index == -1)
                return new GeometryTag(tag);

            // The outer name goes through the overload that does no separator check; only the
            // innermost piece is checked.
            return new GeometryTag(tag.Substring(0, index), FromString(tag.Substring(index + c_seperator.Length)));
            }

        /// <summary>
        /// Initializes the tag if it's null
        /// </summary>
        /// <returns></returns>
        public static GeometryTag InitializeTag(ref GeometryTag tag, string name)
            {
            // An existing tag is kept unchanged, so the name argument is ignored when tag is not
            // null.
            if (tag == null)
                {
                tag = new GeometryTag(name);
                }
            return tag;
            }


        /// <summary>
        /// The component is set only when a new tag is created; an existing tag keeps whatever
        /// component it had.
        /// </summary>
        internal static GeometryTag InitializeTag(ref GeometryTag tag, string name, CurveSetComponent component)
            {
            if (tag == null)
                {
                tag = new GeometryTag(name);
                tag.m_curveSetComponent = component;
                }
            return tag;
            }

        /// <summary>
        /// finds the index in the list of tags of the tag with given source index
        /// </summary>
        /// <param name="tags"></param>
        /// <param name="sourceIndex"></param>
        /// <returns>the index if it exists, -1 if it does not exist</returns>
        internal static int GetIndexInListFromSourceIndex(List<GeometryTagBucket> tags, int sourceIndex)
            {
            // Returns the position of the first bucket whose SourceIndex matches, or -1 when none
            // matches or the list is empty.
            int index = -1;
            foreach (GeometryTagBucket bucket in tags)
                {
                ++index;

                if (bucket.SourceIndex == sourceIndex)
                    {
                    return index;
                    }
                }

            return -1;
            }

        /// <summary>
        /// Prints the list of tags to the given logger, i.e. "Tag name (with source/destination indexes)
        /// </summary>
        /// <param name="tags"></param>
        /// <param name="logger"></param>
        internal static void Log(IList<GeometryTagBucket> tags, ILogger logger)
            {
            logger.debug("Tags ====>");
            int count = 0;
            foreach (GeometryTagBucket bucket in tags)
                {
                // The count shown is 1-based.
                logger.debug("    " + ++count + " : Tag " + bucket.GeometryTag.Name + "Source : " + bucket.SourceIndex);
                }

            logger.debug("<======");
            }

        /// <summary>
        /// Gets the geometry from the tag given the tags, the current geometry, and the tag for the desired geometry
        /// </summary>
        /// <param name="tag"></param>
        /// <param name="tags"></param>
        /// <param name="geom"></param>
        /// <returns></returns>
        public static LinearElement GetGeometryFromTag(GeometryTag tag, IList<GeometryTagBucket> tags, LinearComplex geom)
            {
            int tagIndex;
            return GetGeometryFromTag(tag, tags, geom, out tagIndex);
            }

        /// <summary>
        /// Gets the geometry from the tag given the tags, the current geometry, and the tag for the desired geometry
        /// Also returns the index of the geometry.
        /// </summary>
        /// <param name="tag"></param>
        /// <param name="tags"></param>
        /// <param name="geom"></param>
        /// <param name="tagIndex"></param>
        /// <returns></returns>
        public static LinearElement GetGeometryFromTag(GeometryTag tag, IList<GeometryTagBucket> tags, LinearComplex geom, out int tagIndex)
            {
            // The position of the matching bucket in tags is used as the position in the nested
            // sub elements, so both lists must be in the same order.
            if (tags != null && geom != null)
                {
                for (int i = 0; i < tags.Count; i++)
                    {
                    if (tags[i].GeometryTag.Equals(tag))
                        {
                        tagIndex = i;
                        LinearElement[] elems = geom.GetNestedSubLinearElements();
                        // When the tag matches but there are too few elements, tagIndex is still
                        // set to the match position while null is returned.
                        if (elems.Length > i)
                            return elems[i];
                        else
                            return null;
                        }
                    }
                }
            // Matching tag could not find.
            tagIndex = int.MinValue;
            return null;
            }

        /// <summary>
        /// Gets the geometry from the tag given the tags, the current geometry, and the tag for the desired geometry
        /// </summary>
        /// <param name="tag"></param>
        /// <param name="tags"></param>
        /// <param name="geom"></param>
        /// <returns></returns>
        public static LinearElement GetGeometryFromTag(GeometryTag tag, IList<GeometryTagBucket> tags, ProfileComplex geom)
            {
            int tagIndex;
            return GetGeometryFromTag(tag, tags, geom, out tagIndex);
            }

        /// <summary>
        /// Gets the geometry from the tag given the tags, the current geometry, and the tag for the desired geometry
        /// Also returns the index of the geometry.
        /// </summary>
        /// <param name="tag"></param>
        /// <param name="tags"></param>
        /// <param name="geom"></param>
        /// <param name="tagIndex"></param>
        /// <returns></returns>
        public static LinearElement GetGeometryFromTag(GeometryTag tag, IList<GeometryTagBucket> tags, ProfileComplex geom, out int tagIndex)
            {
            // Same lookup as the LinearComplex overload, but positions are taken from the sub
            // profile elements.
            if (tags != null && geom != null)
                {
                for (int i = 0; i < tags.Count; i++)
                    {
                    if (tags[i].GeometryTag.Equals(tag))
                        {
                        tagIndex = i;
                        LinearElement[] elems = geom.GetSubProfileElements();
                        if (elems.Length > i)
                            return elems[i];
                        else
                            return null;
                        }
                    }
                }
            // Matching tag could not find.
            tagIndex = int.MinValue;
            return null;
            }

        public override bool Equals(object obj)
            {
            GeometryTag tag = obj as GeometryTag;
            if (tag == null)
                return false;

            // Equality compares the ToString text, so tags with different element tags or
            // components are still equal when their names match.
            return tag.ToString() == this.ToString();
            }

        /// <summary>
        /// Gets the hash code.
        /// </summary>
        /// <returns>returns the hash code.</returns>
        public override int GetHashCode()
            {
            // Hashes the same ToString text that Equals compares, so the two agree.
            return ToString().GetHashCode();
            }

        public bool IsRelatedTo(GeometryTag compareTag)
            {
            // True when compareTag equals this tag or any tag further down its child chain.
            return this.Equals(compareTag) || (this.ChildTag != null && this.ChildTag.IsRelatedTo(compareTag));
            }

        internal static GeometryTag CreateBase()
            {
            return new GeometryTag("BASE");
            }

        internal static GeometryTag CreateGap()
            {
            return new GeometryTag("GAP");
            }

        internal static GeometryTag CreateIgnore()
            {
            return new GeometryTag("Ignore");
            }

        internal static GeometryTag CreateBase(int index)
            {
            return new GeometryTag("BASE" + index);
            }

        /// <summary>
        /// Returns an empty string when the interval has no base entity, giving the tag an empty
        /// name.
        /// </summary>
        private static string EncodeInterval(LinearEntity2d interval)
            {
            if (interval.BaseLinearEntity2d == null)
                {
                return string.Empty;
                }

            // Example: markers 3 and 7 would give "3^^7"; because the text holds the separator,
            // the result is split if passed through FromString.
            int startPt = interval.BaseLinearEntity2d.IntervalDefinition.Rule.GetStartIntervalMarkerTag(interval);
            int endPt = interval.BaseLinearEntity2d.IntervalDefinition.Rule.GetStartIntervalMarkerTag(interval);
            return startPt + c_seperator + endPt;
            }

        internal static GeometryTag CreateForInterval(LinearEntity2d interval, GeometryTag subTag)
            {
            return new GeometryTag(EncodeInterval(interval), subTag);
            }

        internal static GeometryTag CreateForIndex(int index)
            {
            return new GeometryTag(index.ToString());
            }
        };
    }
