/*
 * Decides whether an object may be selected by running two checks in order. The first is a
 * built-in pre-check that rejects null arguments and objects whose runtime type fails the
 * inherited IsValidType test. The second runs only if that passed: an optional caller-supplied
 * ObjectSelectionFilter that sees the object's key and has the final say. The key-based Accept
 * overload resolves the key to an object first and then runs the same path, so a subclass
 * overriding either virtual step affects both entry points. The model, lock and complex-component
 * flags are only stored and exposed as properties here.
 */
using System;

namespace Bentley.RalmeNo.Objects {
    /// <summary>
    /// Provides criteria for filtering object sets.
    /// </summary>
    public class ObjectSelectionCriteria : ObjectTypeFilter {
        private bool m_acceptComplexComponents;
        private bool m_allowLocked;
        private bool m_allowAllModels;
        private bool m_allowActiveAndReferenceModels;
        private ObjectSelectionFilter m_selectionFilterDelegate;

        public ObjectSelectionCriteria() {
        }

        /// <summary>
        /// Same as the default constructor, except that AllowAllModels starts with the given value
        /// while the other flags start false.
        /// </summary>
        public ObjectSelectionCriteria(bool allowAllModels)
            : this() {
            m_allowAllModels = allowAllModels;
        }

        public bool AcceptComplexComponents {
            get {
                return m_acceptComplexComponents;
            }
            set {
                m_acceptComplexComponents = value;
            }
        }

        public bool AllowAllModels {
            get {
                return m_allowAllModels;
            }
            set {
                m_allowAllModels = value;
            }
        }

        public bool AllowActiveAndReferenceModels {
            get {
                return m_allowActiveAndReferenceModels;
            }
            set {
                m_allowActiveAndReferenceModels = value;
            }
        }

        public bool AllowLockedElements {
            get {
                return m_allowLocked;
            }
            set {
                m_allowLocked = value;
            }
        }

        /// <summary>
        /// Throws the ArgumentNullException
        /// </summary>
        protected virtual ObjectSelectionCriteriaResponse AcceptPreEventCheck(IObjectTracker objectSpace, object testObject) {
            if (objectSpace == null)
                throw new ArgumentNullException("objectSpace");

            if (testObject == null)
                throw new ArgumentNullException("testObject");

            // The response starts as a rejection with an empty message. It is replaced by an
            // accepting response only after the type check passes; a failed type check returns its
            // own rejection message instead.
            string rejectMessage = "";
            ObjectSelectionCriteriaResponse response = new ObjectSelectionCriteriaResponse(false, rejectMessage);

            Type type = testObject.GetType();

            if (!IsValidType(type)) {
                response = new ObjectSelectionCriteriaResponse(false, "Object type not allowed");
                return response;
            }

            response = new ObjectSelectionCriteriaResponse(true, rejectMessage);
            return response;
        }

        /// <summary>
        /// Delegate to use to check if we want to accept the object
        /// </summary>
        public ObjectSelectionFilter ObjectSelectionFilter {
            get {
                return m_selectionFilterDelegate;
            }
            set {
                m_selectionFilterDelegate = value;
            }
        }

        /// <summary>
        /// Determines if an object can be accepted or not based on various settings
        /// </summary>
        public virtual ObjectSelectionCriteriaResponse Accept(IObjectTracker objectSpace, object testObject) {
            ObjectSelectionCriteriaResponse response = AcceptPreEventCheck(objectSpace, testObject);

            // we can't ask the client until we know the we wouldn't have rejected the element based on other criteria
            if (response.Accepted && m_selectionFilterDelegate != null) {
                // The filter's response replaces the pre-check response entirely, so once the
                // pre-check has passed the filter alone decides acceptance. The filter receives
                // the key obtained from the tracker, not the object itself.
                response = m_selectionFilterDelegate(objectSpace.GetObjectKey(testObject));
            }

            return response;

        }//Accept

        public ObjectSelectionCriteriaResponse Accept(IObjectTracker objectSpace, ObjectKey key) {
            if (objectSpace == null)
                throw new ArgumentNullException("objectSpace");

            if (key == null)
                throw new ArgumentNullException("key");

            // Calls the virtual object overload, so overrides of Accept and AcceptPreEventCheck
            // also apply to key-based checks.
            object value = objectSpace.GetObject(key);
            return Accept(objectSpace, value);

        }//Accept
    }
}
