using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.RalmeNo.DomainModel;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.CadSystem.Interfaces.Data;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.ECObjects.Schema;
using Bentley.Logging;

namespace Bentley.RalmeNo.Model
{
    /// <summary>
    /// The design elements derived from Entry class may be time-stamped.
    /// </summary>
    [Serializable]
    public abstract partial class Entry : TimeStampedInterest, IAssignable, IEntityHolder
    {
        private bool m_isHeld = false;

        internal class Logger
        {
            public static ILogger Log
            {
                get
                {
                    return s_logger;
                }
            }
            private static ILogger s_logger =
                ECSystem.Logging.LoggerManager.CreateLogger("Civil.Model.Entry");
        }

        /// <summary>
        /// This value should be appended to default serialization mechanism to provide compatibility
        /// </summary>
        public static string ObsoletedIsFrozenSerializationCompatibilityString
        {
            get
            {
                // Always yields a comma followed by the text of false, so readers expecting the
                // extra field still find a value.
                return "," + false.ToString();
            }
        }

        #region Public Interface

        /// <summary>
        /// Shallow copy, i.e only bject's members are copied - all references are copied as are
        /// </summary>
        public abstract Entry ShallowCopy();
        /// <summary>
        /// Deep copy, i.e whenever an element holds reference to the MSE element, the MSE element is copied as well
        /// and replaces the origianl one, before the Entity is being copied itself
        /// </summary>
        public abstract Entry DeepCopy();
        #endregion

        #region Internal Interface

        internal static void Register(IECSchema schema)
        {
            ModelRelationshipInfoInstance.AddClass<Entry>(schema, null);
        }

        /// <summary>
        ///  Only derived classes may use this constructor
        /// </summary>
        /// <param name="referencedObject">the design object to hold</param>
        /// <param name="holdEntity">register the component to be with valid transaction id</param>
        protected Entry(Entity referencedObject, bool holdEntity) : base(referencedObject) {
            m_isHeld = holdEntity;
        }

        protected Entry() {
        }

        protected internal bool IsEntityHeld
        {
            get { return m_isHeld; }
            internal set
            {
                m_isHeld = true;
            }
        }

        /// <summary>
        /// List of rules, which reference to this Entry
        /// </summary>
        public IEnumerable<IRule> AllRuleReferences
        {
            get
            {
                return RuleManager.GetRulesReferencingObject(this);
            }
        }


        #endregion Interface

        #region Comparable Overrides

        public override bool Equals(object obj)
        {
            if (obj == null)
                return false;

            Entry entryObj = obj as Entry;
            // The cast to object keeps this null check from calling the overloaded == operator.
            if ((object)entryObj == null)
                return false;
            else
                return Equals(entryObj);
        }

        public bool Equals(Entry p)
        {
            if ((object)p == null)
                return false;

            return (Tag == p.Tag) && ReferencedObject == p.ReferencedObject;
        }

        public override int GetHashCode()
        {
            // Only Tag is hashed, so entries equal by Tag and referenced object always share a
            // hash; same Tag with a different object collides but stays unequal.
            return Tag.GetHashCode();
        }

        public static bool operator ==(Entry a, Entry b)
        {
            // This also covers both operands being null, which counts as equal.
            if (System.Object.ReferenceEquals(a, b))
            {
                return true;
            }
            // The casts to object keep these checks from re-entering this operator.
            if (((object)a == null) || ((object)b == null))
            {
                return false;
            }

            return (a.Tag == b.Tag) && a.ReferencedObject == b.ReferencedObject;
        }

        public static bool operator !=(Entry a, Entry b)
        {
            return !(a == b);
        }
        #endregion

        #region Miscelleneouse shit
        /// <summary>
        /// Creates deep copy of the entry - but all references are to the original reference space.
        /// </summary>
        /// <returns>new entry object instance</returns>
        public virtual Entry DeepCopy(Entity geometricSpace)
        {
            // The default forwards to the parameterless DeepCopy; overrides may use
            // geometricSpace.
            return DeepCopy();
        }

        #endregion

        #region IAssignable Overrides

        // IAssignable
        void IAssignable.Assign(object assignFrom)
        {
            Assign(assignFrom);
        }
        #endregion

        #region Operators and redefines

        internal void AssignFrom(Entry entry)
        {
            Assign(entry);
        }

        protected virtual void Assign(object assignFrom)
        {
            Entry original = assignFrom as Entry;
            // Comparing against a typed null selects Entry's operator; a null or non-Entry
            // argument reaches the throw.
            if (original != (Entry)null)
            {
                SetReferencedObject(original.ReferencedObject);
                // Copies the held flag directly rather than through IsEntityHeld, so a false value
                // carries over too.
                m_isHeld = original.m_isHeld;
            }
            else
            {
                throw new ArgumentOutOfRangeException("assignFrom");
            }
        }
        #endregion

        #region DANGER ZONE !!!
        /// <summary>
        /// Only internal elements like GeomSpace are allowed to change the ref Entity
        /// </summary>
        /// <param name="obj"></param>
        protected sealed override void SetReferencedObject(Entity obj)
        {
            // Sealed so derived classes cannot change how the reference is replaced; Assign relies
            // on this path.
            base.SetReferencedObject(obj);
        }
        #endregion

        #region IEntityHolder

        object IEntityHolder.Entity
        {
            // Exposes the referenced object to IEntityHolder callers without the typed accessor.
            get { return GetReferencedObject(); }
        }
        #endregion
    }
}
