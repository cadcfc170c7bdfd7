/*
 * Keeps an ordered list of DistanceAlongSlopeEntity objects, together with a holder for the
 * BaseProfileEntityRule they belong to. Each public add overload builds a new entity with this
 * object as its parent and leaves unused slope, offset, speed and arc-length slots null. It
 * inserts the entity before the first existing one whose start distance is greater, so repeated
 * adds keep the list sorted by start distance. When no such entity exists, the overload falls
 * through to the internal add, which appends and returns the last index. Removal, lookup and the
 * list setters act on the same list directly and never re-sort it.
 */
using System.Collections;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.Exceptions;
using Bentley.Logging;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects.Data;
using System;
using System.Collections.Generic;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// VariableSlopeDefinitionEntity is an object that preserves the relation of all VariableSlope by attaching their associated profile entity.
    /// </summary>
    public class VariableSlopeDefinitionEntity : Entity
    {
        /// <summary>
        /// Typed as a non-generic IList. Elements are read back with as-casts, so any element that
        /// is not a DistanceAlongSlopeEntity appears as null through GetDistanceAlongSlopeEntity.
        /// </summary>
        private IList m_variableSlopeList = new ArrayList();
        /// <summary>
        /// Holds the rule given to the internal constructor; ProfileEntityRuleHolder and
        /// BaseProfileEntityRuleHolder both return this same field.
        /// </summary>
        private IObjectHolder m_baseProfileRuleHolder = new ObjectHolder();

        #region Constructors
        /// <summary>
        /// Leaves the list empty and assigns no rule to the profile holder; Create behaves the same
        /// way.
        /// </summary>
        public VariableSlopeDefinitionEntity() { }

        internal static VariableSlopeDefinitionEntity Create()
        {
            return new VariableSlopeDefinitionEntity();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="VariableSlopeDefinitionEntity" /> class.
        /// </summary>
        /// <param name="baseProfileRule">The base profile rule.</param>
        internal VariableSlopeDefinitionEntity(BaseProfileEntityRule baseProfileRule)
        {
            // This constructor is the only one that links a profile rule; the other creation paths
            // leave the holder as constructed.
            m_baseProfileRuleHolder.ObjectReference = baseProfileRule;
        }
        #endregion

        #region Public Properties

        public IList VariableSlopes
        {
            get { return m_variableSlopeList; }
            // Replaces the list wholesale without checking or sorting it. The add overloads then
            // assume every element is a DistanceAlongSlopeEntity with a start distance.
            set { m_variableSlopeList = value; }
        }

        public int VariableSlopeEntryCount
        {
            get { return m_variableSlopeList.Count; }
        }

        //BaseProfileEntity

        public IObjectHolder ProfileEntityRuleHolder
        {
            get { return m_baseProfileRuleHolder; }
        }

        #endregion

        #region Internal Properties
        //BaseProfileEntity
        internal IList VariableSlopeDefinitionEntityList
        {
            get
            {
                return this.m_variableSlopeList;
            }
            // Writes the same field as VariableSlopes, so setting either one replaces the list
            // both properties see.
            set
            {
                this.m_variableSlopeList = value;
            }
        }

        //BaseProfileEntity
        internal IObjectHolder BaseProfileEntityRuleHolder
        {
            get { return m_baseProfileRuleHolder; }
            set { m_baseProfileRuleHolder = value; }
        }

        #endregion

        #region Public Methods

        public void RemoveDistanceAlongSlopeEntity(int index)
        {
            // On the default ArrayList, an index outside 0 to Count-1 throws
            // ArgumentOutOfRangeException. The remaining elements keep their order, so the sort by
            // start distance holds.
            m_variableSlopeList.RemoveAt(index);
        }

        public void RemoveDistanceAlongSlopeEntity(DistanceAlongSlopeEntity distanceAlongSlopeEntry)
        {
            // On the default ArrayList, removing an entity that is not in the list leaves the list
            // unchanged.
            m_variableSlopeList.Remove(distanceAlongSlopeEntry);
        }

        public int GetIndexOf(DistanceAlongSlopeEntity distanceAlongSlopeEntry)
        {
            // Returns -1 when the entity is not in the list.
            return m_variableSlopeList.IndexOf(distanceAlongSlopeEntry);
        }

        public DistanceAlongSlopeEntity GetDistanceAlongSlopeEntity(int index)
        {
            // An out-of-range index throws, while an element of another type yields null.
            return m_variableSlopeList[index] as DistanceAlongSlopeEntity;
        }

        /// <summary>
        /// Full start/end form without speed or arc lengths. The scan stops at the first entity
        /// whose start Value exceeds stDist.Value. With starts 0, 50 and 100, a new start of 75 is
        /// inserted at index 2 and 2 is returned. A new start of 50 also lands at index 2, after
        /// the existing 50, because the test is strictly greater.
        /// </summary>
        public int AddDistanceAlongSlopeEntity(DistanceAlongEntry stDist, SlopeEntry stSlope, DeltaZEntry stOffset, DistanceAlongEntry endDist, SlopeEntry endSlope, DeltaZEntry endOffset, OptionEntry<ComplexSlopeStyle> style)
        {
            // The loop returns immediately after inserting, so the insertion never shifts an
            // element that is still to be visited.
            for (int i = 0; i < VariableSlopeEntryCount; i++)
            {
                // stDist must be non-null, and every listed entity must have a start distance,
                // because both Values are read without null checks.
                if (GetDistanceAlongSlopeEntity(i).ReferenceStartDistanceAlongEntry.Value > stDist.Value)
                {
                    m_variableSlopeList.Insert(i, new DistanceAlongSlopeEntity(this, stDist, stSlope, stOffset, endDist, endSlope, endOffset, style, null, null, null)); // empty velocity entry as default
                    return i;
                }
            }

            // Reached when the list is empty or no existing start is greater; the internal
            // overload appends the entity and returns Count-1.
            return AddDistanceAlongSlopeEntity(new DistanceAlongSlopeEntity(this, stDist, stSlope, stOffset, endDist, endSlope, endOffset, style, null, null, null));
        }

        /// <summary>
        /// Slope-only variant. Both offsets are passed as null, so the rule stores no offset
        /// entries; ordering and the returned index follow the first overload.
        /// </summary>
        public int AddDistanceAlongSlopeEntity(DistanceAlongEntry stDist, SlopeEntry stSlope, DistanceAlongEntry endDist, SlopeEntry endSlope, OptionEntry<ComplexSlopeStyle> style)
        {
            for (int i = 0; i < VariableSlopeEntryCount; i++)
            {
                if (GetDistanceAlongSlopeEntity(i).ReferenceStartDistanceAlongEntry.Value > stDist.Value)
                {
                    m_variableSlopeList.Insert(i, new DistanceAlongSlopeEntity(this, stDist, stSlope, null, endDist, endSlope, null, style, null, null, null)); // empty velocity entry as default
                    return i;
                }
            }
            return AddDistanceAlongSlopeEntity(new DistanceAlongSlopeEntity(this, stDist, stSlope, null, endDist, endSlope, null, style, null, null, null));
        }

        /// <summary>
        /// Offset-only variant: both slopes are null, so only the delta-Z entries are stored
        /// alongside the distances.
        /// </summary>
        public int AddDistanceAlongSlopeEntity(DistanceAlongEntry stDist, DeltaZEntry stOffset, DistanceAlongEntry endDist, DeltaZEntry endOffset, OptionEntry<ComplexSlopeStyle> style)
        {
            for (int i = 0; i < VariableSlopeEntryCount; i++)
            {
                if (GetDistanceAlongSlopeEntity(i).ReferenceStartDistanceAlongEntry.Value > stDist.Value)
                {
                    m_variableSlopeList.Insert(i, new DistanceAlongSlopeEntity(this, stDist, null, stOffset, endDist, null, endOffset, style, null, null, null)); // empty velocity entry as default
                    return i;
                }
            }

            return AddDistanceAlongSlopeEntity(new DistanceAlongSlopeEntity(this, stDist, null, stOffset, endDist, null, endOffset, style, null, null, null));
        }

        /// <summary>
        /// Distances-only variant: slope, offset, speed and arc lengths are all null, leaving the
        /// span defined by its start, end and style.
        /// </summary>
        public int AddDistanceAlongSlopeEntity(DistanceAlongEntry stDist, DistanceAlongEntry endDist, OptionEntry<ComplexSlopeStyle> style)
        {
            for (int i = 0; i < VariableSlopeEntryCount; i++)
            {
                if (GetDistanceAlongSlopeEntity(i).ReferenceStartDistanceAlongEntry.Value > stDist.Value)
                {
                    m_variableSlopeList.Insert(i, new DistanceAlongSlopeEntity(this, stDist, null, null, endDist, null, null, style, null, null, null)); // empty velocity entry as default
                    return i;
                }
            }
            return AddDistanceAlongSlopeEntity(new DistanceAlongSlopeEntity(this, stDist, null, null, endDist, null, null, style, null, null, null));
        }

        /// <summary>
        /// Full form plus a design speed; the arc lengths stay null.
        /// </summary>
        public int AddDistanceAlongSlopeEntity(DistanceAlongEntry stDist, SlopeEntry stSlope, DeltaZEntry stOffset, DistanceAlongEntry endDist, SlopeEntry endSlope, DeltaZEntry endOffset, OptionEntry<ComplexSlopeStyle> style, VelocityEntry designSpeed)
        {
            for (int i = 0; i < VariableSlopeEntryCount; i++)
            {
                if (GetDistanceAlongSlopeEntity(i).ReferenceStartDistanceAlongEntry.Value > stDist.Value)
                {
                    m_variableSlopeList.Insert(i, new DistanceAlongSlopeEntity(this, stDist, stSlope, stOffset, endDist, endSlope, endOffset, style, designSpeed, null, null));
                    return i;
                }
            }

            return AddDistanceAlongSlopeEntity(new DistanceAlongSlopeEntity(this, stDist, stSlope, stOffset, endDist, endSlope, endOffset, style, designSpeed, null, null));
        }

        /// <summary>
        /// Slope variant with a design speed; offsets and arc lengths stay null.
        /// </summary>
        public int AddDistanceAlongSlopeEntity(DistanceAlongEntry stDist, SlopeEntry stSlope, DistanceAlongEntry endDist, SlopeEntry endSlope, OptionEntry<ComplexSlopeStyle> style, VelocityEntry designSpeed)
        {
            for (int i = 0; i < VariableSlopeEntryCount; i++)
            {
                if (GetDistanceAlongSlopeEntity(i).ReferenceStartDistanceAlongEntry.Value > stDist.Value)
                {
                    m_variableSlopeList.Insert(i, new DistanceAlongSlopeEntity(this, stDist, stSlope, null, endDist, endSlope, null, style, designSpeed, null, null));
                    return i;
                }
            }

            return AddDistanceAlongSlopeEntity(new DistanceAlongSlopeEntity(this, stDist, stSlope, null, endDist, endSlope, null, style, designSpeed, null, null));
        }

        /// <summary>
        /// Offset variant with a design speed; slopes and arc lengths stay null.
        /// </summary>
        public int AddDistanceAlongSlopeEntity(DistanceAlongEntry stDist, DeltaZEntry stOffset, DistanceAlongEntry endDist, DeltaZEntry endOffset, OptionEntry<ComplexSlopeStyle> style, VelocityEntry designSpeed)
        {
            for (int i = 0; i < VariableSlopeEntryCount; i++)
            {
                if (GetDistanceAlongSlopeEntity(i).ReferenceStartDistanceAlongEntry.Value > stDist.Value)
                {
                    m_variableSlopeList.Insert(i, new DistanceAlongSlopeEntity(this, stDist, null, stOffset, endDist, null, endOffset, style, designSpeed, null, null));
                    return i;
                }
            }

            return AddDistanceAlongSlopeEntity(new DistanceAlongSlopeEntity(this, stDist, null, stOffset, endDist, null, endOffset, style, designSpeed, null, null));
        }

        /// <summary>
        /// Full form with two arc lengths; the design speed stays null.
        /// </summary>
        public int AddDistanceAlongSlopeEntity(DistanceAlongEntry stDist, SlopeEntry stSlope, DeltaZEntry stOffset, DistanceAlongEntry endDist, SlopeEntry endSlope, DeltaZEntry endOffset, OptionEntry<ComplexSlopeStyle> style, DistanceEntry arcLength1, DistanceEntry arcLength2)
        {
            for (int i = 0; i < VariableSlopeEntryCount; i++)
            {
                if (GetDistanceAlongSlopeEntity(i).ReferenceStartDistanceAlongEntry.Value > stDist.Value)
                {
                    m_variableSlopeList.Insert(i, new DistanceAlongSlopeEntity(this, stDist, stSlope, stOffset, endDist, endSlope, endOffset, style, null, arcLength1, arcLength2)); // empty velocity entry as default
                    return i;
                }
            }

            return AddDistanceAlongSlopeEntity(new DistanceAlongSlopeEntity(this, stDist, stSlope, stOffset, endDist, endSlope, endOffset, style, null, arcLength1, arcLength2));
        }

        /// <summary>
        /// Slope variant with arc lengths; offsets and design speed stay null.
        /// </summary>
        public int AddDistanceAlongSlopeEntity(DistanceAlongEntry stDist, SlopeEntry stSlope, DistanceAlongEntry endDist, SlopeEntry endSlope, OptionEntry<ComplexSlopeStyle> style, DistanceEntry arcLength1, DistanceEntry arcLength2)
        {
            for (int i = 0; i < VariableSlopeEntryCount; i++)
            {
                if (GetDistanceAlongSlopeEntity(i).ReferenceStartDistanceAlongEntry.Value > stDist.Value)
                {
                    m_variableSlopeList.Insert(i, new DistanceAlongSlopeEntity(this, stDist, stSlope, null, endDist, endSlope, null, style, null, arcLength1, arcLength2)); // empty velocity entry as default
                    return i;
                }
            }

            return AddDistanceAlongSlopeEntity(new DistanceAlongSlopeEntity(this, stDist, stSlope, null, endDist, endSlope, null, style, null, arcLength1, arcLength2));
        }

        /// <summary>
        /// Offset variant with arc lengths; slopes and design speed stay null.
        /// </summary>
        public int AddDistanceAlongSlopeEntity(DistanceAlongEntry stDist, DeltaZEntry stOffset, DistanceAlongEntry endDist, DeltaZEntry endOffset, OptionEntry<ComplexSlopeStyle> style, DistanceEntry arcLength1, DistanceEntry arcLength2)
        {
            for (int i = 0; i < VariableSlopeEntryCount; i++)
            {
                if (GetDistanceAlongSlopeEntity(i).ReferenceStartDistanceAlongEntry.Value > stDist.Value)
                {
                    m_variableSlopeList.Insert(i, new DistanceAlongSlopeEntity(this, stDist, null, stOffset, endDist, null, endOffset, style, null, arcLength1, arcLength2)); // empty velocity entry as default
                    return i;
                }
            }

            return AddDistanceAlongSlopeEntity(new DistanceAlongSlopeEntity(this, stDist, null, stOffset, endDist, null, endOffset, style, null, arcLength1, arcLength2));
        }

        #endregion

        #region Internal Methods

        //Convenience methods
        //AddDistanceAlongSlopeEntity
        internal int AddDistanceAlongSlopeEntity(DistanceAlongSlopeEntity distanceAlongSlopeEntry)
        {
            // Appends without checking the start distance. The public overloads call this only
            // after finding no greater start, which keeps the list sorted, but a direct caller can
            // break that order.
            m_variableSlopeList.Add(distanceAlongSlopeEntry);
            // Index of the appended entity, matching the kind of index the inserting branches
            // return.
            return m_variableSlopeList.Count - 1;
        }
        #endregion
    }
}
