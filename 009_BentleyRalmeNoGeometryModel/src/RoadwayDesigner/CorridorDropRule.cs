using System;
using System.Collections.Generic;

using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
    {
    /// <summary>
    /// A rule to handle instances of the <see cref="CorridorDrop"/> element.
    /// </summary>
    public sealed class CorridorDropRule : BaseCorridorElementRule
        {
        private CorridorDropRule ()
            {
            }

        /// <summary>
        /// Builds an instance with no model, alignment or drop attached.
        /// </summary>
        internal static CorridorDropRule Create ()
            {
            return new CorridorDropRule ();
            }
        internal CorridorDropRule (CivilModel civilModel, LinearEntity partialHorizontal, CorridorDrop corridorDrop)
            : base (civilModel, partialHorizontal, corridorDrop)
            {
            }

        /// <summary>
        /// The iterator below reaches the base property through this helper, since reading a member
        /// through "base" inside an iterator gives unverifiable code in C#.
        /// </summary>
        private IEnumerable<Entity> GetBaseInternalReferencedEntities ()
            {
            return base.InternalReferencedEntities;
            }

        /// <summary>
        /// This method should never be called. There no rule that inherits from this rule MUST
        /// exist in the dynamically loaded assembly.
        /// </summary>
        internal override void DoNotInheritFromBaseCorridorElementRuleInAnOutsideAssembly ()
            {
            throw new NotImplementedException ();
            }

        /// <summary>
        /// Yields exactly the base rule's entities, read lazily on each enumeration.
        /// </summary>
        protected override IEnumerable<Entity> InternalReferencedEntities
            {
            get
                {
                foreach (var entity in GetBaseInternalReferencedEntities())
                    {
                    yield return entity;
                    }
                }
            }

        /// <summary>
        /// Adds nothing to the report, so this rule never reports an integrity problem.
        /// </summary>
        protected override void CheckIntegrity (ModelIntegrityReport report)
            {
            }
        }
    }
