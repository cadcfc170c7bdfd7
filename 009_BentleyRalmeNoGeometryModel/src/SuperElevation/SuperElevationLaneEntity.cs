/*
 * A lane entity that keeps two object holders: one for a superelevation space and one for the
 * SuperElevationLaneEntityRule that governs the lane. Most getters pass through the rule and
 * return null when the rule holder has no rule. The public constructor builds that rule from the
 * plan element's civil model. It also links the entity to the plan element's superelevation space.
 * When the rule evaluates, it calls Touch on its target lane before persisting it. Lookups by name
 * go through the rule's name set.
 */
using System;

using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Common;
using Bentley.RalmeNo.GeometryModel.Surface;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation
{
    public class SuperElevationLaneEntity : NamedEntityReferenced
    {
        /// <summary>
        /// Raised by Touch. SuperElevationLaneEntityRule.EvaluateTarget touches its target each
        /// time it gets past the null check, so the value grows once per successful evaluation that
        /// reached this lane. The internal setter can overwrite it directly.
        /// </summary>
        private int m_touchCount = 0;

        private SuperElevationLaneEntity( ) : base( )
        {
        }

        /// <summary>
        /// The only way to reach the private parameterless constructor. Both holders start as the
        /// fresh ObjectHolder instances from the field initializers and are meant to be filled
        /// through the internal holder properties.
        /// </summary>
        internal static SuperElevationLaneEntity Create( )
        {
            return new SuperElevationLaneEntity( );
        }

        /// <summary>
        /// The reference is dereferenced down to GeometricSpace.GeometricModel.CivilModel, so a
        /// null reference or a missing link in that chain throws. The new rule gets the same plan
        /// element as its BaseHorizontal and the same superelevation space as this entity.
        /// </summary>
        public SuperElevationLaneEntity( LinearEntity2dInPlan reference, SuperElevationNamedEntity superElevation, UInt32 colorIndex, String sectionName )
        {
            m_superElevationSpaceHolder.ObjectReference = reference.SuperElevationSpace;
            m_superElevationLaneEntityRuleHolder.ObjectReference = new SuperElevationLaneEntityRule( reference.GeometricSpace.GeometricModel.CivilModel, reference, superElevation, colorIndex, sectionName );
        }

        /// <summary>
        /// Returns the same object as BaseHorizontal, typed as LinearEntity2d.
        /// </summary>
        public LinearEntity2d BaseHorizontal2d
        {
            get 
            {
                if (Rule == null)
                {
                    return null;
                }
                else
                {
                    return Rule.BaseHorizontal;
                }
            }
        }

        public LinearEntity2dInPlan BaseHorizontal
        {
            get
            {
                if (Rule == null)
                {
                    return null;
                }
                else
                {
                    return Rule.BaseHorizontal;
                }
            }
        }

        public SuperElevationLaneEntityRule Rule
        {
            get 
            {
                // The `as` cast yields null both when the holder is empty and when it holds an
                // object of another type. Every getter above and below relies on that null to
                // short-circuit.
                return m_superElevationLaneEntityRuleHolder.ObjectReference as SuperElevationLaneEntityRule;
            }
        }

        public SuperElevationSpace SuperElevationSpace
        {
            get 
            {
                return m_superElevationSpaceHolder.ObjectReference as SuperElevationSpace;
            }
        }

        public SuperElevationLaneEntity GetSuperElevationLaneEntityByName(string name)
        {
            // Without a rule there is no name set to search, so the lookup ends with null instead
            // of throwing.
            if (Rule == null)
            {
                return null;
            }
            return Rule.GetSuperElevationLaneEntityByName(name);
        }

        internal Int32 TouchCount
        {
            get
            {
                return m_touchCount;
            }

            set
            {
                m_touchCount = value;
            }
        }

        internal void Touch()
        {
            m_touchCount++;
        }

        /// <summary>
        /// Replacing the holder itself, rather than its ObjectReference, changes what Rule returns.
        /// </summary>
        internal IObjectHolder SuperElevationLaneEntityRuleHolder
        {
            get
            {
                return m_superElevationLaneEntityRuleHolder;
            }

            set
            {
                m_superElevationLaneEntityRuleHolder = value;
            }
        }

        internal IObjectHolder SuperElevationSpaceHolder
        {
            get
            {
                return m_superElevationSpaceHolder;
            }

            set
            {
                m_superElevationSpaceHolder = value;
            }
        }

        private IObjectHolder m_superElevationLaneEntityRuleHolder = new ObjectHolder();
        private IObjectHolder m_superElevationSpaceHolder = new ObjectHolder();
    }
}
