using System;
using System.Collections.Generic;

using Bentley.RalmeNo.GeometryModel.SpatialModel.Utilities.DataPortabilityManagement;

using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Utilities;
using Bentley.RalmeNo.GeometryModel.ECClasses.Utilities;

namespace Bentley.RalmeNo.GeometryModel
{
    class DependencyAnalyzer
    {
        /// <summary>
        /// Append an entity, if not already there, at the end of entity list
        /// </summary>
        /// <param name="dependentList"></param>
        /// <param name="entity"></param>
        /// <returns>true if there were a change</returns>
        private static bool AddToDependentList(IList<Entity> dependentList, Entity entity)
        {
            // A null entity and a repeat are both ignored; the return value tells the caller
            // whether the list grew.
            if (entity != null && !dependentList.Contains(entity))
            {
                dependentList.Add(entity);
                return true;
            }
            return false;
        }

        /// <summary>
        /// Add every dependent entity from 'root' to the list of dependent entities.
        /// </summary>
        /// <param name="root"></param>
        /// <param name="rootList"></param>
        /// <param name="dependentList"></param>
        /// <param name="nestedComponentList"></param>
        /// <param name="veto"></param>
        /// <param name="accept"></param>
        private static void AppendDependentFromRoot(Entity root, IList<GeometricEntity> rootList, IList<Entity> dependentList, IList<GeometricComponent> nestedComponentList, VetoRootComponent veto, Entity.AcceptDependentEntityDelegate accept)
        {
            if (veto != null && veto(rootList, root))
                return;
            // Recursion stops here when an entity is already listed, which keeps cycles in the
            // dependency graph from looping forever.
            if (!AddToDependentList(dependentList, root))
                return;
            foreach (Entity dependent in root.GetDependentsEntities(accept))
                AppendDependentFromRoot(dependent, rootList, dependentList, nestedComponentList, veto, accept);
            // Components are recorded after their dependents have been walked, so nested ones come
            // before their parents.
            GeometricComponent proxy = root as GeometricComponent;
            if (null != proxy && !nestedComponentList.Contains(proxy))
                nestedComponentList.Add(proxy);
        }

        #region Rule or scope references management

        /// <summary>
        /// Subsitute an entity to its effective if it's a shadow entity
        /// </summary>
        /// <param name="entity"></param>
        /// <returns></returns>
        private static Entity TrySubstituteShadowToEffective(Entity entity)
        {
            LinearEntity2dInPlanShadow shadow = entity as LinearEntity2dInPlanShadow;
            if (shadow != null)
            {
                // Shadows are swapped for their effective entity, so that membership checks use
                // the entity that is really copied.
                entity = shadow.GetEffective();
            }
            return entity;
        }

        /// <summary>
        /// Return true if an entity can be consider as a defined entity, i.e. it's data are set
        /// 
        /// host of unnamed meter on top of existing Horizontal can be considered as defined because it will be defined by the reference entity
        /// </summary>
        /// <param name="entity"></param>
        /// <returns></returns>
        private static bool CanBeConsideredAsConstantEntity(Entity entity)
        {
            // Can not rely on 'IsReferencedEntityConstant' check as a rule may refers the space in front of it as result space.

            if ((entity is ThreeDSpace))
                return true;

            // A geometric entity is constant only when every enhanced rule referring to it treats
            // it as a constant reference; with no such rules it is constant.
            if (entity is GeometricEntity)
            {
                bool isConstant = true;
                foreach (EnhancedRule rule in entity.GetRuleReferences<EnhancedRule>())
                    if (!rule.IsReferencedEntityConstant(entity))
                    {
                        isConstant = false;
                        break;
                    }
                return isConstant;
            }

            if (entity is DistanceAlongParameter)
            {
                DistanceAlongParameter distanceAlong = entity as DistanceAlongParameter;
                bool isConstant = true;
                foreach (EnhancedRule rule in entity.GetRuleReferences<EnhancedRule>())
                    if (rule.IsParameterActive(distanceAlong))
                    {
                        isConstant = false;
                        break;
                    }
                return isConstant;
            }

            // Any other entity is constant only when no rule affects it at all.
            return !entity.AllAffectingRules.GetEnumerator().MoveNext();
        }

        /// <summary>
        /// Check if an entity is contained in dependents list. If not, add it to the missing list and return true.
        /// Return true if the entity is not defined
        /// </summary>
        /// <param name="ruleTarget"></param>
        /// <param name="ruleReference"></param>
        /// <param name="dependentsDictionnary"></param>
        /// <param name="missingReferences"></param>
        /// <param name="allDefined"></param>
        /// <returns></returns>
        private static bool CheckDependentStatusFromReference(Entity ruleTarget, Entity ruleReference, Dictionary<Entity, bool> dependentsDictionnary, IList<Entity> missingReferences, ref bool allDefined)
        {
            bool missing = false;
            // Constant references need not be copied, so they never count as missing.
            if (!CanBeConsideredAsConstantEntity(ruleReference))
            {
                if (!dependentsDictionnary.ContainsKey(ruleReference))
                {
                    missingReferences.Add(ruleReference);
                    missing = true;
                }
                else if (!dependentsDictionnary[ruleReference] && ruleReference != ruleTarget)
                    allDefined = false;
            }
            return missing;
        }

        /// <summary>
        /// Remove owned linkages from dependent list
        /// </summary>
        /// <param name="dependents"></param>
        /// <param name="nestedComponents"></param>
        /// <returns></returns>
        private static bool RemoveNestedDependents(List<Entity> dependents, IList<GeometricComponent> nestedComponents)
        {
            List<Entity> theDependents = new List<Entity>(dependents);
            bool containsNestedCell = false;
            foreach (Entity entity in theDependents)
                if (entity.IsEmbedded || ((entity is GeometricComponent) && nestedComponents.Contains(entity as GeometricComponent)))
                {
                    // Identify  dependance if any of the treated component is a civil cell or if at least one dependent 
                    // element of the dependent graph if a civil cell.
                    if (entity is CivilCell || entity.EmbeddingComponent is CivilCell)
                        containsNestedCell = true;
                    dependents.Remove(entity);
                }
            return containsNestedCell;
        }

        /// <summary>
        /// Check that all elements are defined.
        /// Only check the references of the last element of a base or end point (if this figure appears in the list) 
        /// The first and second check are meant to reject QuickDesign base horizontal in its sub-horizontal level.
        /// 
        /// Complexity is o(n2) (two nested loop using all the dependent list). It could be o(n), but I hesitate because there is 
        /// maybe a better solution to design.
        /// 
        /// Returns true if all elements are defined
        /// </summary>
        /// <param name="dependentsDictionnary"></param>
        /// <param name="rootList"></param>
        /// <param name="missingReferences"></param>
        /// <param name="nestedComponents"></param>
        /// <returns></returns>
        private static bool CheckRemainingUndefined(Dictionary<Entity, bool> dependentsDictionnary, IList<GeometricEntity> rootList, IList<Entity> missingReferences, IList<GeometricComponent> nestedComponents)
        {
            bool isCompletelyDefined = true;
            bool noChanges = true; // True when all result of "all elements are defined" is false

            List<Entity> entitiesToRemove = new List<Entity>();
            List<Entity> entitiesToDefine = new List<Entity>();

            foreach (var item in dependentsDictionnary)
                if (false == item.Value)
                {
                    bool allDeclared = true;
                    bool toBeRemoved = false;

                    LinearEntity2dInPlan refered2d = (item.Key as LinearEntity2dInPlan);
                    // Start/end interval plan entities whose base linear is a root are dropped,
                    // never copied.
                    if (refered2d != null && refered2d.BaseLinearEntity2d != null && rootList.Contains(refered2d.BaseLinearEntity2d) && refered2d.IsStartEndInterval)
                        toBeRemoved = true; // Do not copy (QuickDesign) linears from base that are in derive linear - in fact this is more an object protection thing, this should never occured

                    if (!toBeRemoved)
                    {
                        // Walks up through embedding components until it finds a level that has
                        // root entities; only that level's references are checked.
                        for (Entity current = item.Key; current != null; current = current.EmbeddingComponent)
                        {
                            if (current is LinearEntity3d)
                            {
                                LinearEntity3d entity3d = current as LinearEntity3d;
                                // A 3d entity whose plan parent was not made from 3d is judged by
                                // the parent's references.
                                if (entity3d.ParentActiveLinearEntity2dInPlan != null && !entity3d.ParentActiveLinearEntity2dInPlan.IsGeneratedFrom3d)
                                    current = entity3d.ParentActiveLinearEntity2dInPlan;
                            }
                            bool riched = false;
                            foreach (Entity reference in current.GetRootEntities())
                            {
                                riched = true;
                                if (CheckDependentStatusFromReference(current, TrySubstituteShadowToEffective(reference), dependentsDictionnary, missingReferences, ref allDeclared))
                                {
                                    // A missing linear reference does not remove a constrained 2d
                                    // point; any other missing reference removes the entity.
                                    toBeRemoved = !(reference is LinearEntity2d && current is ConstrainedPointEntity2d);
                                    if (toBeRemoved)
                                        break;
                                }
                            }
                            // Once a level has had any root entities, the walk stops, whether or
                            // not something was missing.
                            if (riched)
                                break;
                        }
                    }

                    if (toBeRemoved)
                        entitiesToRemove.Add(item.Key);
                    else if (allDeclared)
                        entitiesToDefine.Add(item.Key);
                    else
                        isCompletelyDefined = false;
                }

            foreach (Entity entity in entitiesToRemove)
            {
                dependentsDictionnary.Remove(entity);
                GeometricComponent proxy = entity as GeometricComponent;
                if (null != proxy && nestedComponents.Contains(proxy))
                    nestedComponents.Remove(proxy);
                noChanges = false;
            }
            foreach (Entity entity in entitiesToDefine)
            {
                dependentsDictionnary[entity] = true;
                noChanges = false;
            }

            // If current dependent list can't be defined, break and remove all undefined elements
            if (noChanges)
            {
                isCompletelyDefined = true;
                entitiesToRemove.Clear();
                foreach (var item in dependentsDictionnary)
                    if (false == item.Value)
                    {
                        entitiesToRemove.Add(item.Key);
                    }
                foreach (Entity entity in entitiesToRemove)
                    dependentsDictionnary.Remove(entity);
            }
            return isCompletelyDefined;
        }

        /// <summary>
        /// Remove undefined dependent from dependents list (that mean fully mean elements that reference a not-copied element).
        /// 
        /// This is used as an entry point
        /// </summary>
        /// <param name="dependents"></param>
        /// <param name="rootList"></param>
        /// <param name="missingReferences"></param>
        /// <param name="nestedComponents"></param>
        private static void RemoveUndefinedDependents(List<Entity> dependents, IList<GeometricEntity> rootList, IList<Entity> missingReferences, IList<GeometricComponent> nestedComponents)
        {
            Dictionary<Entity, bool> dependentsDictionnary = new Dictionary<Entity, bool>();
            bool isCompletelyDefined;

            // Preparation of the integrity check of the cell
            foreach (Entity item in dependents)
                dependentsDictionnary.Add(item, false);
            foreach (GeometricEntity item in rootList)
                dependentsDictionnary.Add(item, true);

            // Each pass either defines or removes at least one entry, or ends through the
            // no-change branch, so this loop always terminates.
            do
            {
                isCompletelyDefined = CheckRemainingUndefined(dependentsDictionnary, rootList, missingReferences, nestedComponents);
            } while (!isCompletelyDefined);

            // Now extract data from dependent list
            for (int i = dependents.Count - 1; 0 <= i; i--)
                if (!dependentsDictionnary.ContainsKey(dependents[i]))
                    dependents.RemoveAt(i);
        }

        /// <summary>
        /// Identify an entity referenced by the root entities, and remove it from dependent list.
        /// 
        /// Typically, this remove base horizontal of a QuickDesign element. 
        /// </summary>
        /// <param name="rootElement"></param>
        /// <param name="dependentList"></param>
        private static void RemoveRootReferencedEntities(Entity rootElement, IList<Entity> dependentList)
        {
            // Recurses on each removed reference so that chains of referenced bases are stripped
            // as well; anything already removed is not visited again.
            foreach (IRule rule in rootElement.AllAffectingRules) 
            {
                if (rule is BaseGeometricRule)
                {                    
                    foreach (GeometricEntity reference in (rule as BaseGeometricRule).ReferencedGeometricEntities) 
                        if (dependentList.Contains(reference))
                        {
                            dependentList.Remove(reference);
                            RemoveRootReferencedEntities(reference, dependentList);
                        }

                    continue; // of for-each rule
                }

                if (rule is IntervalDefinitionRule)
                {
                    IntervalDefinitionRule intervalDefinitionRule = rule as IntervalDefinitionRule; 
                    if (dependentList.Contains(intervalDefinitionRule.ElementToTrim))
                    {
                        dependentList.Remove(intervalDefinitionRule.ElementToTrim);
                        RemoveRootReferencedEntities(intervalDefinitionRule.ElementToTrim, dependentList);
                    }

                    continue; // of for-each rule
                }

                if (rule is DistanceParameterRule) 
                {
                    DistanceParameterRule distanceParameterRule = rule as DistanceParameterRule;
                    foreach (GeometricEntity reference in distanceParameterRule.ReferencedEntities) 
                        if (dependentList.Contains(reference))
                        {
                            dependentList.Remove(reference);
                            RemoveRootReferencedEntities(reference, dependentList);
                        }
                }
            }
        }

        #endregion

        #region Public Methods
        /// <summary>
        ///  Return the dependent list used applied on all IEnumerator of elements of CivilElement
        /// </summary>
        /// <param name="rootList"></param>
        /// <param name="accept"></param>
        /// <returns></returns>
        public static List<Entity> GetDependentsFromRootListForCopyElement(IList<GeometricEntity> rootList, Entity.AcceptDependentEntityDelegate accept)
        {
            List<Entity> dependents;
            List<Entity> missingReferencesList;
            List<GeometricComponent> nestedComponentsList;
            bool containsCell;
            // Element copy: no veto, no root-reference removal, and nested dependents are kept.
            GetDependentsFromRootList(rootList, out dependents, out nestedComponentsList, out missingReferencesList, null, false, out containsCell, accept, false);
            return dependents;
        }

        /// <summary>
        /// Return the dependent list and some more
        /// </summary>
        /// <param name="rootList"></param>
        /// <param name="dependentsList"></param>
        /// <param name="nestedComponentsList"></param>
        /// <param name="missingReferencesList"></param>
        /// <param name="veto"></param>
        /// <param name="containsDependentFromOtherCell"></param>
        public static void GetDependentsFromRootListForCopyCivilCell(IList<GeometricEntity> rootList, out List<Entity> dependentsList, out List<GeometricComponent> nestedComponentsList, out List<Entity> missingReferencesList, VetoRootComponent veto, out bool containsDependentFromOtherCell)
        {
            // Cell copy: veto applies, root references and nested dependents are removed, and no
            // accept filter is used.
            GetDependentsFromRootList(rootList, out dependentsList, out nestedComponentsList, out missingReferencesList, veto, true, out containsDependentFromOtherCell, null, true);
        }

        /// <summary>
        /// Veto callback
        /// </summary>
        /// <param name="rootList"></param>
        /// <param name="entity"></param>
        /// <returns></returns>
        public delegate bool VetoRootComponent(IList<GeometricEntity> rootList, Entity entity); // veto if true is returned

        /// <summary>
        /// Return the dependent list and some more
        /// </summary>
        /// <param name="rootList"></param>
        /// <param name="dependentsList"></param>
        /// <param name="nestedComponentsList"></param>
        /// <param name="missingReferencesList"></param>
        /// <param name="veto"></param>
        /// <param name="removeRootReference"></param>
        /// <param name="containsDependentFromOtherCell"></param>
        /// <param name="accept"></param>
        /// <param name="removeNested"></param>
        private static void GetDependentsFromRootList(IList<GeometricEntity> rootList, out List<Entity> dependentsList, out List<GeometricComponent> nestedComponentsList, out List<Entity> missingReferencesList, VetoRootComponent veto, bool removeRootReference, out bool containsDependentFromOtherCell, Entity.AcceptDependentEntityDelegate accept, bool removeNested)
        {
            dependentsList = new List<Entity>();
            missingReferencesList = new List<Entity>();
            nestedComponentsList = new List<GeometricComponent>();

            foreach (GeometricEntity entity in rootList)
                AppendDependentFromRoot(entity, rootList, dependentsList, nestedComponentsList, veto, accept);

            foreach (GeometricEntity entity in rootList)
            {
                // Roots are added by the walk itself, so they are taken out here;
                // RemoveUndefinedDependents relies on them being absent.
                if (dependentsList.Contains(entity))
                    dependentsList.Remove(entity);

                //Old approach to remove entities
                if (removeRootReference)
                    RemoveRootReferencedEntities(entity, dependentsList);
            }

            if (dependentsList.Count > 0)
                RemoveUndefinedDependents(dependentsList, rootList, missingReferencesList, nestedComponentsList);

            // Remove components from the dependent list is in the same civil cell
            containsDependentFromOtherCell = false;
            if (removeNested && dependentsList.Count > 0)
                containsDependentFromOtherCell = RemoveNestedDependents(dependentsList, nestedComponentsList);
        }
        #endregion

        #region Logger
        public class Logger : RalmeNo.Logger
        {
            private static Logger s_logger;
            private Logger(string name) : base(name) { }
            public static Logger Instance
            {
                get
                {
                    // Lazy creation is not guarded by a lock.
                    if (null == s_logger)
                        s_logger = new Logger("Geometry.Model.DependencyAnalyzer");
                    return s_logger;
                }
            }
            public void LogObject(string message, object obj)
            {
                if (obj is NamedEntity && (obj as NamedEntity).IsNamed)
                    debug(message + ": [{0}, {1}] {2} ", (obj as Entity).DebugID, (obj as NamedEntity).Name, obj.GetType());
                else if (obj is Entity)
                    debug(message + ": [{0}] {1} ", (obj as Entity).DebugID, obj.GetType());
                else
                    debug(message + ": [{0}] {1} ", obj, obj.GetType());
            }
            public void LogEntityList<T>(string message, IEnumerable<T> list) where T : Entity
            {
                int i = 0;
                debug(message + "==>");
                foreach (T item in list)
                {
                    Entity item2 = item;
                    LogObject(string.Format("    {0}", i++), item2);
                }
                debug("=====================================================================");
            }

            public void LogObjectList(string message, IEnumerable<object> list)
            {
                int i = 0;
                debug(message + "==>");
                foreach (object item in list)
                {
                    LogObject(string.Format("    {0}", i++), item);
                }
                debug("=====================================================================");
            }
        }
        #endregion
    }
}
