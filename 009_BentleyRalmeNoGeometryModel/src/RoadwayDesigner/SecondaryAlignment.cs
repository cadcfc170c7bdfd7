/*
 * Defines a corridor element that spans a station range on the base horizontal and follows another
 * plan alignment at start and stop offsets. The constructor creates a SecondaryAligmentRule for
 * the element and tags the partial-horizontal rule. The offset and segment properties read and
 * write through that rule, which they reach via BaseCorridorElementRule. GetXml writes a
 * "SecondaryAlignment" element when there is geometry to describe.
 */
using System;
using System.Globalization;
using System.Xml;

using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Geometry.Platform;
using Bentley.RalmeNo.Application.Geometry;
using Bentley.RalmeNo.Objects.Rules;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
{
    public sealed class SecondaryAlignment : BaseCorridorElement
    {
        //. ctor
        private SecondaryAlignment()
            : base (false)
        {
        }

        //. factory create method
        internal static SecondaryAlignment Create ()
        {
            return new SecondaryAlignment();
        }

        //- lifecycle

        internal SecondaryAlignment(CivilModel civilModel, PlanSpace geometricSpace, LinearEntity horizontalReference, LinearEntity2dInPlan secondaryAlignmentReference, OffsetEntry startOffset, OffsetEntry endOffset, DistanceDefinition distanceDefintion)
            : base(civilModel, geometricSpace, horizontalReference, distanceDefintion)
        {
            // The rule object is not kept in a field. The properties below find it through
            // BaseCorridorElementRule, cast to SecondaryAligmentRule.
            SecondaryAligmentRule rule = new SecondaryAligmentRule (civilModel, this, PartialHorizontal, secondaryAlignmentReference, startOffset, endOffset);

            // base reference rule tag
            PartialHorizontalRule.SetTag(TAG_SecondaryAlignmentRule);
        }

        //. retrieve a Secondary Alignment Start Offset
        public double OffsetStart
        {
            get
            {
                // Goes straight to the rule's start offset entry, so a missing rule raises
                // NullReferenceException.
                return SecondaryAligmentRule.ReferenceStartOffset.Value;
            }

            set
            {
                SecondaryAligmentRule.ReferenceStartOffset.Value = value;
            }
        }

        //. retrieve a Secondary Alignment stop Offset
        public double OffsetStop
        {
            get
            {
                return SecondaryAligmentRule.ReferenceEndOffset.Value;
            }

            set
            {
                SecondaryAligmentRule.ReferenceEndOffset.Value = value;
            }        
        }

        //. retrieve a Secondary Alignment element
        public LinearEntity2dInPlan SecondaryAlignmentSegment
        {
            get
            {
                // This is the plan entity the split code hands to the new alignment.
                return SecondaryAligmentRule.ReferenceSecondaryAlignment;
            }
        }

        //. retrieve the secondary alignment rule
        public SecondaryAligmentRule SecondaryAligmentRule
        {
            get
            {
                // The "as" cast gives null when the element's rule is of another type.
                return BaseCorridorElementRule as SecondaryAligmentRule;
            }
        }

        //. write the secondary alignment element into the given parent node
        internal void GetXml (IObjectTracker objectSpace, XmlDocument irdDocument, XmlNode parentNode)
        {
            // Nothing is written unless the partial horizontal has plan geometry of positive
            // length and a segment is set.
            if (PartialHorizontal != null && PartialHorizontal.PlanGeometry != null && PartialHorizontal.PlanGeometry.Length > 0.0 && SecondaryAlignmentSegment != null)
            {
                XmlElement obj_SecondaryAlignment = irdDocument.CreateElement("SecondaryAlignment");
                parentNode.AppendChild(obj_SecondaryAlignment);

                ObjectKey oKey = objectSpace.GetObjectKey(SecondaryAlignmentSegment);
                // The alignmentOID attribute is left out when the object space has no key for the
                // segment.
                if (oKey != null)
                    obj_SecondaryAlignment.SetAttribute("alignmentOID", objectSpace.GetDynamicInstanceId(oKey));

                // Invariant culture keeps '.' as the decimal separator in the offsets.
                obj_SecondaryAlignment.SetAttribute("startOffset", OffsetStart.ToString(CultureInfo.InvariantCulture));
                obj_SecondaryAlignment.SetAttribute("stopOffset", OffsetStop.ToString(CultureInfo.InvariantCulture));

                //. set start station
                XmlElement startStation = irdDocument.CreateElement("StartStation");
                obj_SecondaryAlignment.AppendChild(startStation);
                // Stations are written by the static helper on BaseCorridorRule against this
                // element's base horizontal.
                BaseCorridorRule.SetStationEle(startStation, BaseHorizontal, StartStation);

                //. set stop station
                XmlElement stopStation = irdDocument.CreateElement("StopStation");
                obj_SecondaryAlignment.AppendChild(stopStation);
                BaseCorridorRule.SetStationEle(stopStation, BaseHorizontal, StopStation);
            }
        }

        internal override void DoNotInheritFromBaseCorridorElementInAnOutsideAssembly()
        {
            // Throws if it is ever invoked.
            throw new NotImplementedException();
        }

        public static readonly Guid TAG_SecondaryAlignmentRule = new Guid("{DFC8F24A-2223-415c-BA89-2BA90323684D}");
    }
}
