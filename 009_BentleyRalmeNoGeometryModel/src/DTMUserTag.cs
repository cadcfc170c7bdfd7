/*
 * Holds a DTMFeatureUserTagRange and a next-tag counter. The public constructor starts NextTag at
 * the range's numeric value, so a range with value N begins at N. Create uses the protected
 * constructor, which leaves the range at DTMFeatureFromFile and NextTag at 0. Nothing in the class
 * advances NextTag; callers change it through the setter.
 */
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.ECObjects.Persistence;
using Bentley.GeometryNET;
using Bentley.TerrainModelNET;
using Bentley.RalmeNo.TerrainModel.ImportExport;
using Bentley.RalmeNo.Geometry;

#pragma warning disable CA1416
namespace Bentley.RalmeNo.GeometryModel
    {
    internal class DTMUserTag : Entity
        {
        private long m_nextTag;
        private DTMFeatureUserTagRange m_tagRange = DTMFeatureUserTagRange.DTMFeatureFromFile;

        protected DTMUserTag ()
            {
            }

        internal static DTMUserTag Create()
            {
            return new DTMUserTag();
            }

        public DTMUserTag (DTMFeatureUserTagRange tagRange)
            {
            m_tagRange = tagRange;
            m_nextTag = (long) tagRange;
            }

        public DTMFeatureUserTagRange TagRange
            {
            get { return m_tagRange; }
            set { m_tagRange = value; }
            }

        public long NextTag
            {
            get { return m_nextTag; }
            set { m_nextTag = value; }
            }
        }
    }
#pragma warning restore CA1416
