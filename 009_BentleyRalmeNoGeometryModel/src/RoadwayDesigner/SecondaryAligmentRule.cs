/*
 * Defines a corridor element rule that ties a secondary alignment, built over a partial
 * horizontal, to a plan alignment with a start offset and an end offset. The constructor stores
 * the alignment and both offsets in the base class under the numeric ReferenceTag values, and each
 * getter reads them back by the same tag. The offset getters also turn a stored plain
 * DistanceEntry into an OffsetEntry and swap it in, so reading them can change what is stored.
 * InternalReferencedEntities yields the base references, then the offset distance parameters, then
 * the alignment.
 */
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Solids;
using System.Collections.Generic;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
{
    public sealed class SecondaryAligmentRule : BaseCorridorElementRule
    {
        #region Constructor
        private SecondaryAligmentRule()
        {
        }
        #endregion

        #region Factory
        /// <summary>
        /// Builds a rule through the private constructor; no alignment or offset entries are added.
        /// </summary>
        internal static SecondaryAligmentRule Create()
        {
            return new SecondaryAligmentRule();
        }

        internal SecondaryAligmentRule(CivilModel civilModel, SecondaryAlignment secondaryAlignment, LinearEntity partialHorizontal,
            LinearEntity2dInPlan alignment, OffsetEntry startOffset, OffsetEntry endOffset) :
            base(civilModel, partialHorizontal, secondaryAlignment)
        {
            // The alignment is registered as a mandatory reference, while the two offsets are
            // plain entries. The getters below find all three only through these same tag values.
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferenceSecondaryAlignment, alignment);
            AddEntry((uint)ReferenceTag.ReferenceStartOffset, startOffset);
            AddEntry((uint)ReferenceTag.ReferenceEndOffset, endOffset);
        }
        #endregion

        #region Public Properties

        private enum ReferenceTag
        {
            /// <summary>
            /// These values are the keys that the constructor and the getters share. Changing one
            /// changes where an entry is stored and where it is looked up.
            /// </summary>
            ReferenceSecondaryAlignment = 2,
            ReferenceStartOffset = 3,
            ReferenceEndOffset = 4
        };

        public OffsetEntry ReferenceStartOffset
        {
            get
            {
                // The stored entry may be a DistanceEntry that is not an OffsetEntry. In that case
                // a new OffsetEntry with the same Value replaces it under the same tag, so later
                // reads return that object and the conversion happens at most once per entry.
                DistanceEntry entry = (DistanceEntry)GetEntry((uint)ReferenceTag.ReferenceStartOffset);
                OffsetEntry value = entry as OffsetEntry;
                if (value == null)
                {
                    value = new OffsetEntry(entry.Value);
                    this.ReplaceEntry((uint)ReferenceTag.ReferenceStartOffset, entry, value);
                }
                return value;
            }
        }
        public OffsetEntry ReferenceEndOffset
        {
            get
            {
                // Same conversion as the start offset, under the end offset tag.
                DistanceEntry entry = (DistanceEntry)GetEntry((uint)ReferenceTag.ReferenceEndOffset);
                OffsetEntry value = entry as OffsetEntry;
                if (value == null)
                {
                    value = new OffsetEntry(entry.Value);
                    this.ReplaceEntry((uint)ReferenceTag.ReferenceEndOffset, entry, value);
                }
                return value;
            }
        }
        public LinearEntity2dInPlan ReferenceSecondaryAlignment
        {
            get { return GetReferenceEntity<LinearEntity2dInPlan>((uint)ReferenceTag.ReferenceSecondaryAlignment); }
        }

        #endregion
        /// <summary>
        /// Lets the iterator below enumerate the base references through an ordinary method call
        /// instead of a base access inside its own body.
        /// </summary>
        private IEnumerable<Entity> GetBaseInternalReferencedEntities()
        {
            return base.InternalReferencedEntities;
        }

        internal override void DoNotInheritFromBaseCorridorElementRuleInAnOutsideAssembly()
        {
        }

        protected override IEnumerable<Entity> InternalReferencedEntities
        {
            get
            {
                // Deferred: nothing runs until the sequence is enumerated, and the first
                // enumeration reads the offset getters, which may replace their stored entries.
                // The order is base references, start distance parameter, end distance parameter,
                // then the secondary alignment. Null parameters and a null alignment are skipped.
                foreach (Entity entity in GetBaseInternalReferencedEntities())
                {
                    yield return entity;
                }

                // now add all distance parameters
                if (ReferenceStartOffset != null && ReferenceStartOffset.DistanceParameter != null)
                {
                    yield return ReferenceStartOffset.DistanceParameter;
                }

                if (ReferenceEndOffset != null && ReferenceEndOffset.DistanceParameter != null)
                {
                    yield return ReferenceEndOffset.DistanceParameter;
                }

                if (ReferenceSecondaryAlignment != null)
                {
                    yield return ReferenceSecondaryAlignment;
                }
            }
        }

        protected override void CheckIntegrity(ModelIntegrityReport report)
        {

        }
    }
}
