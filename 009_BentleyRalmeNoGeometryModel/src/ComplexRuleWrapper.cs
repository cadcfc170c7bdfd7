namespace Bentley.RalmeNo.GeometryModel
{
    using System.Collections.Generic;
    using Bentley.RalmeNo.Geometry.ParametricCell;
    using Bentley.RalmeNo.LinearGeometry;
    using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
    using Bentley.RalmeNo.Objects;
    using Bentley.RalmeNo.Objects.Data;
    using Bentley.RalmeNo.Objects.RuleManagement;
    using Bentley.RalmeNo.Model;
    using Bentley.GeometryNET;
    using Bentley.RalmeNo.Geometry;
    using Bentley.RalmeNo.Geometry.Services;


    
    public class ComplexRuleWrapper
    {
        /// <summary>
        /// Returns null when the rule does not implement IComplexRule, so callers must check the
        /// result before use; no wrapper is ever built around a plain rule.
        /// </summary>
        static public ComplexRuleWrapper MakeComplexRuleWrapper(BaseGeometricRule rule)
        {
            IComplexRule complexRule = rule as IComplexRule;
            if (complexRule != null)
            {
                return new ComplexRuleWrapper(complexRule);
            }
            return null;
        }

        /// <summary>
        /// Internal so that outside code goes through MakeComplexRuleWrapper, which guarantees the
        /// wrapped rule is a complex rule.
        /// </summary>
        internal ComplexRuleWrapper(IComplexRule rule)
        {
            this.m_cplxRule = rule;
        }

        /// <summary>
        /// Every operation below forwards to this helper, read fresh from the rule on each access,
        /// so the wrapper holds no entry state of its own and always reflects the rule's current
        /// chain.
        /// </summary>
        protected ComplexRuleHelper Accessor
        {
            get 
            {
                return this.m_cplxRule.ComplexRuleHelper;
            }
        }

        /// <summary>
        /// Returns a wrapped rule behind this wrapper.
        /// </summary>
        public BaseGeometricRule GeometricRule
        {
            get
            {
                // Null is never expected here in practice, since only a BaseGeometricRule can be
                // wrapped through MakeComplexRuleWrapper, but a rule built through the internal
                // constructor that is not one would give null.
                return this.m_cplxRule as BaseGeometricRule;
            }
        }

        #region Implementation

        /// <summary>
        /// Entities removed or changed by the swap are added to rulesToDelete and modifiedRules,
        /// which the caller owns and must process afterwards.
        /// </summary>
        protected void SwapSnapPointAndReferencesForInsert(LinearEntity2d thisEntity, bool connectAtBeginning,
                        bool removeUnswitchableSnapPoint,
                        IList<BaseGeometricRule> rulesToDelete,
                        IList<BaseGeometricRule> modifiedRules)
        {
            Accessor.SwapSnapPointAndReferencesForInsert(thisEntity, connectAtBeginning, removeUnswitchableSnapPoint, rulesToDelete, modifiedRules);
        }

        /// <summary>
        /// Gets the linear entity in a complex rule closest to a given point
        /// </summary>
        /// <param name="nearPnt"> point near which the entity is sought</param>
        /// <param name="deepSearch">bool value indicating whether a deep search is required or not</param>
        /// <param name="priorityToBack">bool value indicating priority to select back entity</param>
        /// <returns> the searched linear entity</returns>
        public ComplexRuleEntry GetLinearEntryFromComplexRuleByPoint(DPoint3d nearPnt, bool deepSearch, bool priorityToBack)
        {
            return this.Accessor.GetLinearEntryByPoint(nearPnt, deepSearch, priorityToBack);
        }

        /// <summary>
        /// Overload without search options; the helper chooses its own search behaviour, which may
        /// differ from calling the three-argument form.
        /// </summary>
        public ComplexRuleEntry GetLinearEntryFromComplexRuleByPoint(DPoint3d nearPnt)
        {
            return this.Accessor.GetLinearEntryFromComplexRuleByPoint(nearPnt);            
        }

        /// <summary>
        /// Checks whether the linear entity can form a rule with the complex rule when appended
        /// </summary>
        /// <param name="entityToTest">entity to be tested</param>
        /// <returns>true if the entity can form a rule else false</returns>
        public bool IsLinearEntityEligibleForAppend(LinearEntity2d entityToTest)
        {
            return this.Accessor.IsLinearEntityEligibleForAppend(entityToTest);
        }

        /// <summary>
        /// Checks whether the linear entity can form a rule with the complex rule when redefined
        /// </summary>
        /// <param name="entityToTest">entity to be tested</param>
        /// <returns>true if the entity can form a rule else false</returns>
        public bool IsLinearEntityEligibleForRedefine(LinearEntity2d entityToTest)
        {
            return this.Accessor.IsLinearEntityEligibleForRedefine(entityToTest);
        }

        /// <summary>
        /// Inserts the linear entity in the complex rule provided its eligible for form a rule with the complex rule.
        /// </summary>
        /// <param name="thisEntity">entity to be inserted</param>
        /// <param name="objectTracker">tracks the objects created or deleted</param>
        public void InsertAppendEntity(LinearEntity2d thisEntity, bool insertAtBeginning, IObjectTracker objectTracker)
        {
            // The eligibility tests above are not called here, so callers should check
            // IsLinearEntityEligibleForAppend first.
            Accessor.InsertAppendEntity(thisEntity, insertAtBeginning, objectTracker);
        }

        /// <summary>
        /// Checks if the linear entity can form a rule with the complex rule and is tangent at the starting point of the entity
        /// </summary>
        /// <param name="entityToTest">entity to be tested</param>
        /// <param name="isReverse">the entity is to be reversed before inserted in the complex rule</param>
        /// <returns>true if the entity can form a rule else false</returns>
        public bool IsLinearEntityConnectedAndTangentAtStart(LinearEntity2d entityToTest, ref bool isReverse)
        {
            // isReverse is a ref output telling the caller whether the entity must be reversed
            // before insertion; its incoming value may be overwritten.
            return Accessor.IsLinearEntityConnectedAndTangentAtStart(entityToTest, ref isReverse);
        }

        /// <summary>
        /// Checks if the linear entity can form a rule with the complex rule and is tangent at the ending point of the entity
        /// </summary>
        /// <param name="entityToTest">entity to be tested</param>
        /// <param name="isReverse">the entity is to be reversed before inserted in the complex rule</param>
        /// <returns>true if the entity can form a rule else false</returns>
        public bool IsLinearEntityConnectedAndTangentAtEnd(LinearEntity2d entityToTest, ref bool isReverse)
        {
            return Accessor.IsLinearEntityConnectedAndTangentAtEnd(entityToTest, ref isReverse);
        }

        /// <summary>
        /// Rules made obsolete by the split are appended to ruleToDelete for the caller to remove;
        /// the returned entry comes straight from the helper and may be null.
        /// </summary>
        public ComplexRuleEntry SplitEntryUsingIntervals(ComplexRuleEntry entryToSplit,
                                                            PointEntity2d splitPointEntity,
                                                            IList<BaseGeometricRule> ruleToDelete)
        {
            return Accessor.SplitEntryUsingIntervals(entryToSplit, splitPointEntity, ruleToDelete);
        }

        /// <summary>
        /// Splits the linear entity fence at the end point of its connected entity in that fence
        /// </summary>
        /// <param name="connectedEntity">entity connected in the linear entity fence forming the complex rule</param>
        /// <param name="startOfEntity">whether the connectedEntity was connected to the start of the linear entity fence or its end,
        ///                             use true in case of start of the linear entity fence else false
        ///                             </param>
        /// <returns>
        /// returns 0 if failed to split
        /// returns 1 if split happened with no change in the loops of the linear entity fence
        /// returns 2 if splitting resulted in 1 loop
        /// returns 3 if splitting resulted in multiple loops        
        /// </returns>
        public int SplitEntry(LinearEntity2d connectedEntity, bool startOfEntity)
        {
            // Callers should test for 0 before assuming the chain changed; 2 and 3 signal that the
            // loop structure of the fence was altered.
            return Accessor.SplitEntry(connectedEntity, startOfEntity);
        }

        /// <summary>
        /// Gets the root FEntry of any given complex rule entry
        /// </summary>
        /// <param name="entry">complex rule entry whose root FEntry is required</param>
        /// <returns>the root FEntry whose offset is to be modified else null</returns>
        public ComplexRuleEntry GetRootEntry(ComplexRuleEntry entry)
        {
            // Passes this wrapper along with the entry so the helper can walk up from the entry to
            // its root within this rule.
            return Accessor.GetRootEntry(this, entry);
        }

        /// <summary>
        /// Returns the highest linear entity of the complex rule wrapper
        /// </summary>
        public LinearEntity2d TargetLinearEntity
        {
            get
            {
                return this.m_cplxRule.TargetLinearEntity;
            }
        }

        /// <summary>
        /// Top-level entries only; use GetNestedEntryList to include entries inside nested
        /// complexes.
        /// </summary>
        public IList<ComplexRuleEntry> GetEntryList()
        {
            return this.Accessor.GetEntryList();
        }

        public ComplexRuleEntry GetEntryBy2Points(DPoint3d startPnt, DPoint3d endPnt)
        {
            return Accessor.GetEntryBy2Points(startPnt, endPnt);
        }

        public ComplexRuleEntry GetEntryByLinearEntity(LinearEntity2d linearEntity)
        {
            return Accessor.GetComplexRuleEntry(linearEntity);
        }

        public IList<ComplexRuleEntry> GetNestedEntryList()
        {
            return this.Accessor.GetNestedEntryList();
        }
        
        /// <summary>
        /// Index range checking is left to the helper; no bounds test is done here.
        /// </summary>
        public LinearEntity2d GetLinearEntity2dAtIndex(int index)
        {
            return this.Accessor.GetLinearEntity2dAtIndex(index);
        }

        #endregion

        /// <summary>
        /// Returns the start ComplexEntry of the complex geometric rule.
        /// </summary>
        /// <returns>The start entry.</returns>
        public ComplexRuleEntry StartEntity
        {
            get
            {
                // Start and end come from the nested list, not from GetEntryList, so they can be
                // entries inside a nested complex rather than top-level entries.
                IList<ComplexRuleEntry> linearEntityList = this.Accessor.GetNestedEntryList();

                // An empty or null nested list yields null instead of throwing, so a rule with no
                // entries has no start entity.
                if ((linearEntityList == null) || linearEntityList.Count == 0)
                {
                    return null;
                }

                // The 'as' cast never fails here because the list is already typed as
                // ComplexRuleEntry; a null element is passed through as null.
                return linearEntityList[0] as ComplexRuleEntry;
            }
        }

        /// <summary>
        /// Returns the end ComplexEntry of the complex geometric rule.
        /// </summary>
        /// <returns>The end entry.</returns>
        public ComplexRuleEntry EndEntity
        {
            get
            {
                // Re-reads the nested list on each call, so reading StartEntity and then EndEntity
                // can see different lists if the rule changes in between.
                IList<ComplexRuleEntry> linearEntityList = this.Accessor.GetNestedEntryList();

                if ((linearEntityList == null) || linearEntityList.Count == 0)
                {
                    return null;
                }

                // Last element of the nested list; for a single-entry list this is the same entry
                // that StartEntity returns.
                return linearEntityList[linearEntityList.Count - 1];
            }
        }

        /// <summary>
        /// Returns true if an entity of the complex geometric rule totally contained within its start or end.
        /// </summary>
        /// <param name="entityToTest"> enity is to be tested</param>
        /// <returns></returns>
        public bool IsLinearEntityEmbedded(LinearEntity2d entityToTest)
        {
            return this.Accessor.IsLinearEntityEmbedded(entityToTest);
        }

        public bool ContainsNestedComplex()
        {
            return this.Accessor.ContainsNestedComplex();
        }

        #region Privates

        IComplexRule m_cplxRule;
        #endregion
    }
}
