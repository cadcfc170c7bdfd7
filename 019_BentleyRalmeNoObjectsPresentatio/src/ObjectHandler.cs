/*
 * Defines the base handler that decides how model objects are presented: which properties are
 * hidden, which friends are gathered for properties, manipulators and actions, and which quick
 * tools and commands are allowed. Each virtual member returns a neutral default (null, an empty
 * sequence, true or false) for subclasses to override. Property filtering checks the class name of
 * the instance that owns the property, and the property's category. InternalFilterProperty merges
 * each filter result into a value the caller passes by reference. The internal manipulator
 * wrappers call the overridable gatherers and link each returned reference to its parent.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using Bentley.RalmeNo.CadSystem;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Objects.Presentation
{
    public abstract class ObjectHandler : ModelEntityHandler
    {
        public ObjectHandler()
            : base()
        {
        }

        /// <summary>
        /// Exact, case-sensitive match on the class name of the instance that owns the property;
        /// the two checks below work the same way with other names.
        /// </summary>
        protected bool IsHeader(IECPropertyValue propertyValue)
        {
            string t = propertyValue.Instance.ClassDefinition.Name;
            if (t == "MstnHeader")
            {
                return true;
            }

            return false;
        }

        protected bool IsGraphicHeader(IECPropertyValue propertyValue)
        {
            string t = propertyValue.Instance.ClassDefinition.Name;
            if (t == "MstnGraphHeader")
            {
                return true;
            }

            return false;
        }

        protected bool IsLockedElement(IECPropertyValue propertyValue)
        {
            string t = propertyValue.Instance.ClassDefinition.Name;
            if (t == "MstnLockedElement")
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Calls the overridable FilterProperty and stores its result only when it compares greater
        /// than the value already held, so a ref value passed through several calls can only rise
        /// in enum order, never fall.
        /// </summary>
        internal void InternalFilterProperty(ref Bentley.ECObjects.UI.PresentationFilterReturnValue returnValue, object obj, string requestor, string controlType, string propertyEnabler, string category, string stateFileName, IECPropertyValue propertyValue, Bentley.ECObjects.Instance.ECInstanceListSet instanceListSet)
        {
            Bentley.ECObjects.UI.PresentationFilterReturnValue newFilterReturnValue = this.FilterProperty( obj, requestor, controlType, propertyEnabler, category, stateFileName, propertyValue, instanceListSet);

            if (newFilterReturnValue > returnValue)
            {
                returnValue = newFilterReturnValue;
            }
        }


        /// <summary>
        /// Checks run in the order graphic header, header, locked element, then category; any match
        /// returns Hide at once, and only a property that passes all four gets Allow.
        /// </summary>
        public virtual Bentley.ECObjects.UI.PresentationFilterReturnValue FilterProperty(object obj, string requestor, string controlType, string propertyEnabler, string category, string stateFileName, IECPropertyValue propertyValue, ECInstanceListSet instanceListSet)
        {
            if (IsGraphicHeader(propertyValue))
            {
                return Bentley.ECObjects.UI.PresentationFilterReturnValue.Hide;
            }

            if (IsHeader(propertyValue))
            {
                return Bentley.ECObjects.UI.PresentationFilterReturnValue.Hide;
            }

            if (IsLockedElement(propertyValue))
            {
                return Bentley.ECObjects.UI.PresentationFilterReturnValue.Hide;
            }

            // This category is used by DgnPlatform for a generic category that not belong somewhere else.  We never show it.
            if ("Miscellaneous" == category)
            {
                return Bentley.ECObjects.UI.PresentationFilterReturnValue.Hide;
            }

            return Bentley.ECObjects.UI.PresentationFilterReturnValue.Allow;
        }

        /// <summary>
        /// The default returns false for every object, property and control; subclasses override it
        /// to decide per case.
        /// </summary>
        public virtual bool FilterManipulatorControl(object obj, IECPropertyValue propertyValue, ManipulatorControl manipulatorControl)
        {
            return false;
        }

        /// <summary>
        /// These capability members default to null, meaning the object offers no such handler;
        /// DefaultHandler overrides DisplayHandler and NavObject.
        /// </summary>
        public virtual IDisplayHandler DisplayHandler { get { return null; } }

        public virtual IDrawHandler DrawHandler { get { return null; } }

        public virtual IDrawCutHandler DrawCutHandler { get { return null; } }

        public virtual NavObject NavObject { get { return null; } }

        public virtual ITransformManipulator TransformManipulator { get { return null; } }

        /// <summary>
        /// An iterator with no yield, so the default is an empty sequence rather than null.
        /// </summary>
        public virtual IEnumerable GetFriendsForProperties(IObjectSpace objectSpace, object obj)
        {
            yield break;
        }

        /// <summary>
        /// Unless overridden, the iModel friend set is the same as the property friend set.
        /// </summary>
        public virtual IEnumerable GetIModelFriendsForProperties(IObjectSpace objectSpace, object obj)
        {
            return this.GetFriendsForProperties(objectSpace, obj);
        }

        public virtual bool IncludeInIModel(IObjectSpace objectSpace, object obj)
        {
            return true;
        }

        protected internal virtual IEnumerable<ObjectReference> GetFriendsForManipulators(IObjectSpace objectSpace, object obj)
        {
            yield break;
        }

        /// <summary>
        /// Lazy iterator: nothing runs until the result is enumerated, and each reference gets its
        /// Parent set to objRef just before it is yielded, so a partial enumeration only updates
        /// the references already returned.
        /// </summary>
        internal IEnumerable<ObjectReference> GetFriendsForManipulatorsInternal(IObjectSpace objectSpace, ObjectReference objRef)
        {
            foreach (ObjectReference oRef in this.GetFriendsForManipulators(objectSpace, objRef.Object))
            {
                oRef.Parent = objRef;
                yield return oRef;
            }
        }

        public virtual bool RequiresContextToGatherFriendsForManipulators
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// The default ignores the context and falls back to the context-free overload, so a
        /// subclass that overrides only that overload still works when a context is supplied.
        /// </summary>
        protected internal virtual IEnumerable<ObjectReference> GetFriendsForManipulators(IObjectSpace objectSpace, object obj, IManipulatorContext manipulatorContext)
        {
            return this.GetFriendsForManipulators(objectSpace, obj);
        }

        /// <summary>
        /// Same lazy parent linking as the context-free wrapper, but it dispatches to the overload
        /// that takes the context.
        /// </summary>
        internal IEnumerable<ObjectReference> GetFriendsForManipulatorsWithContext(IObjectSpace objectSpace, ObjectReference objRef, IManipulatorContext manipulatorContext)
        {
            foreach (ObjectReference oRef in this.GetFriendsForManipulators(objectSpace, objRef.Object, manipulatorContext))
            {
                oRef.Parent = objRef;
                yield return oRef;
            }
        }

        public virtual object GetParentForSelectionExpand(object obj)
        {
            return null;
        }

        public virtual IEnumerable GetFriendsForActions(IObjectSpace objectSpace, object obj)
        {
            yield break;
        }

        public virtual IEntryHitsProvider EntryHitsProvider
        {
            get
            {
                return null;
            }
        }

        public virtual bool AllowsQuickTools
        {
            get
            {
                return true;
            }
        }

        public virtual bool AllowsQuickPropertiesTool
        {
            get
            {
                return true;
            }
        }

        public virtual bool AllowsQuickDeleteTool(object obj)
        {
            return true;
        }

        public virtual bool IsCommandAvailable
        {
            get
            {
                return true;
            }
        }

        public virtual bool HonorNativeManipulatorWhenNoOthers(object obj)
        {
            return true;
        }

        protected internal virtual ObjectHandler GetHandlerForSlave(object slave)
        {
            return null;
        }

        /// <summary>
        /// Empty by default, leaving the action list unchanged.
        /// </summary>
        protected internal virtual void ModifyActionList(IList<InPlaceAction> actions, IObjectSpace objectSpace, object instance) { }
    }
}
