using System;
using System.Linq;

using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.Logging;
using Bentley.ECSystem.Logging;


namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// A holder for an underlying <see cref="Bentley.RalmeNo.Model.Entry"/>.
    /// </summary>
    /// <typeparam name="TEntry">The type of the held <see cref="Bentley.RalmeNo.Model.Entry"/>.</typeparam>
    public class EntryHolder<TEntry> where TEntry : Entry
    {
        private TEntry m_entry;
        /// <summary>
        /// Holders start passive; callers switch this flag themselves.
        /// </summary>
        private bool m_isPassive = true;

        /// <summary>
        /// Initializes a new instance storing the passed entry.
        /// </summary>
        /// <param name="entry">The entry.</param>
        public EntryHolder(TEntry entry)
        {
            m_entry = entry;
        }

        /// <summary>
        /// Gets or sets the entry.
        /// </summary>
        public TEntry Entry
        {
            get
            {
                return m_entry;
            }
            set
            {
                m_entry = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the controller is passive or not.
        /// </summary>
        public bool IsPassive
        {
            get
            {
                return m_isPassive;
            }
            set
            {
                m_isPassive = value;
            }
        }
    }

    /// <summary>
    /// A holder for an underlying <see cref="Bentley.RalmeNo.Objects.BoolEntry"/>.
    /// </summary>
    public class BoolEntryHolder
    {
        private BoolEntry m_boolEntry;
        private bool m_isPassive = true;

        /// <summary>
        /// Initializes a new instance storing the passed entry.
        /// </summary>
        /// <param name="entry">The entry.</param>
        public BoolEntryHolder(BoolEntry entry)
        {
            m_boolEntry = entry;
        }

        /// <summary>
        /// Gets the entry.
        /// </summary>
        public BoolEntry Entry
        {
            get
            {
                return m_boolEntry;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the controller is passive or not.
        /// </summary>
        public bool IsPassive
        {
            get
            {
                return m_isPassive;
            }
            set
            {
                m_isPassive = value;
            }
        }
    }

    /// <summary>
    /// A holder for an underlying <see cref="Bentley.RalmeNo.Objects.IntegerEntry"/>.
    /// </summary>
    public class IntegerEntryHolder
    {
        private IntegerEntry m_integerEntry;
        private bool m_isPassive = true;

        internal IntegerEntryHolder(IntegerEntry entry)
        {
            m_integerEntry = entry;
        }

        /// <summary>
        /// Gets the entry.
        /// </summary>
        public IntegerEntry Entry
        {
            get
            {
                return m_integerEntry;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the controller is passive or not.
        /// </summary>
        public bool IsPassive
        {
            get
            {
                return m_isPassive;
            }
            set
            {
                m_isPassive = value;
            }
        }
    }

    /// <summary>
    /// A holder for an underlying option entry.
    /// </summary>
    public class OptionEntryHolder<TOption>
    {
        private TOption m_entry;
        private bool m_isPassive = true;

        /// <summary>
        /// Initializes a new instance storing the given entry. 
        /// </summary>
        /// <param name="entry">The entry.</param>
        public OptionEntryHolder(TOption entry)
        {
            m_entry = entry;
        }

        /// <summary>
        /// Gets the entry.
        /// </summary>
        public TOption Entry
        {
            get
            {
                return m_entry;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the controller is passive or not.
        /// </summary>
        public bool IsPassive
        {
            get
            {
                return m_isPassive;
            }
            set
            {
                m_isPassive = value;
            }
        }
    }

    /// <summary>
    /// A holder for an underlying <see cref="PointEntry"/>.
    /// </summary>
    public class PointEntryHolder : EntryHolder<PointEntry>, IValueProvider<GeometryNET.DPoint3d>, IValueProvider
    {
        private GeometricRuleController m_controller;
        private bool m_hasInitialCoordinates;
        private GeometryNET.DPoint3d m_initialCoordinates;
        private bool m_inPlan;

        protected PointEntryHolder(GeometricRuleController controller, bool inPlan) : this(null, controller, inPlan)
        {
        }

        protected PointEntryHolder(PointEntry entry, GeometricRuleController controller, bool inPlan) : base(entry)
        {
            this.m_controller = controller;
            this.m_inPlan = inPlan;
        }

        #region IValueProvider<GeometryNET.DPoint3d> Members
        /// <summary>
        /// The explicit interface getter reads base.Entry without lazy creation. It returns
        /// DPoint3d.Zero when nothing is held, and its setter silently does nothing in that case.
        /// </summary>
        GeometryNET.DPoint3d IValueProvider<GeometryNET.DPoint3d>.Value
        {
            get
            {
                if (base.Entry != null)
                {
                    return base.Entry.Value;
                }
                else
                {
                    return GeometryNET.DPoint3d.Zero;
                }
            }
            set
            {
                if (base.Entry != null)
                {
                    base.Entry.Value = value;
                }
            }
        }
        #endregion

        /// <summary>
        /// Gets or sets the coordinates of the point element of this entry.
        /// </summary>
        public GeometryNET.DPoint3d Value
        {
            get
            {
                // Unlike the explicit interface value, this goes through the lazy Entry property,
                // so reading it may create a point entry or throw.
                return Entry.PointElement.Coordinates;
            }
            set
            {
                Entry.PointElement.Coordinates = value;
            }
        }

        /// <summary>
        /// Gets the geometric space.
        /// </summary>
        public GeometricSpace GeometricSpace
        {
            get
            {
                return m_controller.GeometricSpace;
            }
        }

        /// <summary>
        /// Gets or sets a entry.
        /// </summary>
        /// <remarks>If not already set by the constructor, the entry will be lazy-initialized when this property will be accessed.</remarks>
        public new PointEntry Entry
        {
            // Resolves the point entry lazily. A held entry is dropped when its point entity is
            // tracked but deleted, or untracked yet carrying its own EntityID, so a fresh entry
            // matching the controller's GeometricSpace replaces it. Throws
            // InvalidOperationException when no entry can be held or created.
            get
            {
                PointEntry entry = null;
                if (base.Entry != null)
                {
                    // A 2D point element takes precedence; the 3D element is only consulted when
                    // the 2D one is null.
                    PointEntity2d pointEntity = base.Entry.PointElement;
                    if (pointEntity == null)
                    {
                        pointEntity = base.Entry.PointElement3d;
                    }

                    if (pointEntity != null)
                    {
                        // The deletion check needs a live controller and object space; if either
                        // is disposed, the held entry is kept as is.
                        if ((!m_controller.IsDisposed) && ((m_controller.ObjectSpace) != null) && (!(m_controller.ObjectSpace as IObjectSpace).IsDisposed))
                        {
                            if (m_controller.ObjectSpace.IsTracked(pointEntity))
                            {
                                ObjectKey key = m_controller.ObjectSpace.GetObjectKey(pointEntity);
                                if (m_controller.ObjectSpace.IsObjectDeleted(key))
                                {
                                    base.Entry = null;
                                }
                            }
                            else
                            {
                                // In this case the point entity was not found through the controller. So:
                                // If the point entity has an own individual EntityID, we deal with a 2d point from file
                                // that does not match with the GeometricSpace of the geometric rule controller.
                                // Set base.Entry to null and provide a new point entry below which suits the GeometricSpace.
                                if (!String.IsNullOrEmpty(pointEntity.EntityID))
                                {
                                    base.Entry = null;
                                }
                            }
                        }
                    }
                }

                // From here on, base.Entry is null only if it was never set or was just dropped
                // above.
                if (base.Entry != null)
                {
                    entry = base.Entry;
                }
                else
                {
                    // A TwoDSpace takes precedence over a ThreeDSpace. Any other kind of
                    // GeometricSpace creates nothing and leads to the exception below.
                    TwoDSpace tdSpace = m_controller.GeometricSpace as TwoDSpace;
                    if (tdSpace != null)
                    {
                        // Initial coordinates apply only if SetCoordinates ran before the first
                        // creation. Once an entry is stored, later initial coordinates are ignored
                        // until that entry is dropped again.
                        if (m_hasInitialCoordinates)
                        {
                            entry = PointEntry.CreateInTwoDSpace(tdSpace, m_initialCoordinates, m_inPlan);
                        }
                        else
                        {
                            entry = PointEntry.CreateInTwoDSpace(tdSpace, m_inPlan);
                        }
                        // The created entry is cached, so repeated reads return the same instance
                        // instead of creating a new point each time.
                        base.Entry = entry;
                    }
                    else
                    {
                        ThreeDSpace ddSpace = m_controller.GeometricSpace as ThreeDSpace;
                        if (ddSpace != null)
                        {
                            if (m_hasInitialCoordinates)
                            {
                                // The inPlan flag has no effect in 3D space; it is only passed for
                                // TwoDSpace creation.
                                entry = PointEntry.CreateInThreeDSpace(ddSpace, m_initialCoordinates);
                            }
                            else
                            {
                                entry = PointEntry.CreateInThreeDSpace(ddSpace);
                            }
                            base.Entry = entry;
                        }
                    }
                }

                // This is reached with a null entry only when GeometricSpace is neither a
                // TwoDSpace nor a ThreeDSpace, or is null.
                if (base.Entry == null)
                {
                    throw Bentley.Exceptions.ThrowingPolicy.Apply(new InvalidOperationException("The GeometricSpace property of the GeometricRuleController is not yet set."));
                }

                return base.Entry;
            }
            // Protected setter to store entries that are not created by the entry holder by itself (like entries from
            // applied rules).
            protected set
            {
                base.Entry = value;
            }
        }

        /// <summary>
        /// Gets the <see cref="Bentley.RalmeNo.Model.PointEntity2d"/>.
        /// </summary>
        public PointEntity2d PointElement
        {
            get
            {
                return Entry.PointElement;
            }
        }


        /// <summary>
        /// Wraps a shallow copy so that edits do not reach the passed entry directly. Returns null
        /// for a null entry. The inPlan flag is derived from the original's point element being a
        /// PointEntity2dInPlan.
        /// </summary>
        public static PointEntryHolder CreateFromShallowCopy(PointEntry entry, GeometricRuleController controller)
        {
            if (entry == null)
            {
                return null;
            }

            return new PointEntryHolder(entry.ShallowCopy() as PointEntry, controller, entry.PointElement is PointEntity2dInPlan);
        }

        /// <summary>
        /// Makes sure that a point entry holder is created iff it is null.
        /// </summary>
        /// <param name="holder">The <see cref="PointEntryHolder"/> that should be filled with a <see cref="PointEntry"/> instance.</param>
        /// <param name="controller">The <see cref="GeometricRuleController"/> to be asked for the creation of a <see cref="PointEntry"/> object.</param>
        public static void CreateIfUndefined(ref PointEntryHolder holder, GeometricRuleController controller)
        {
            CreateIfUndefined(ref holder, controller, false);
        }

        /// <summary>
        /// Makes sure that a point entry holder is created iff it is null.
        /// </summary>
        /// <param name="holder">The <see cref="PointEntryHolder"/> that should be filled with a <see cref="PointEntry"/> instance.</param>
        /// <param name="controller">The <see cref="GeometricRuleController"/> to be asked for the creation of a <see cref="PointEntry"/> object.</param>
        /// <param name="inPlan">Indicates if the created <see cref="PointEntry"/> instance is derived from <see cref="PointEntity2dInPlan"/> or <see cref="PointEntity2dInSection"/></param>
        internal static void CreateIfUndefined(ref PointEntryHolder holder, GeometricRuleController controller, bool inPlan)
        {
            // An existing holder is left untouched, including its inPlan flag.
            if (holder == null)
            {
                holder = new PointEntryHolder(controller, inPlan);
            }
        }

        /// <summary>
        /// Makes sure that a point entry holder is created iff it is null.
        /// </summary>
        /// <param name="holder">The <see cref="PointEntryHolder"/> that should be filled with a <see cref="PointEntry"/> instance.</param>
        /// <param name="initialCoordinates">The initial coordinates of the new <see cref="PointEntry"/> instance.</param>
        /// <param name="controller">The <see cref="GeometricRuleController"/> to be asked for the creation of a <see cref="PointEntry"/> object.</param>
        internal static void CreateIfUndefined(ref PointEntryHolder holder, GeometryNET.DPoint3d initialCoordinates, GeometricRuleController controller)
        {
            CreateIfUndefined(ref holder, initialCoordinates, controller, false);
        }

        /// <summary>
        /// Makes sure that a point entry holder is created iff it is null.
        /// </summary>
        /// <param name="holder">The <see cref="PointEntryHolder"/> that should be filled with a <see cref="PointEntry"/> instance.</param>
        /// <param name="initialCoordinates">The initial coordinates of the new <see cref="PointEntry"/> instance.</param>
        /// <param name="controller">The <see cref="GeometricRuleController"/> to be asked for the creation of a <see cref="PointEntry"/> object.</param>
        /// <param name="inPlan">Indicates if the created <see cref="PointEntry"/> instance is derived from <see cref="PointEntity2dInPlan"/> or <see cref="PointEntity2dInSection"/></param>
        internal static void CreateIfUndefined(ref PointEntryHolder holder, GeometryNET.DPoint3d initialCoordinates, GeometricRuleController controller, bool inPlan)
        {
            // Initial coordinates are applied even when the holder already existed. They only take
            // effect if that holder has not yet created its entry.
            CreateIfUndefined(ref holder, controller, inPlan);
            holder.SetCoordinates(initialCoordinates);
        }

        /// <summary>
        /// Sets the coordinates of this entry based on an initial coordinat value.
        /// </summary>
        /// <param name="coord">The initial vector for the coordinates.</param>
        private void SetCoordinates(GeometryNET.DPoint3d coord)
        {
            // Only records the coordinates; they are consumed the next time the lazy Entry getter
            // creates a point entry.
            m_hasInitialCoordinates = true;
            m_initialCoordinates = coord;
        }

        #region IValueProvider Members

        Type IValueProvider.ValueClrType
        {
            get
            {
                return typeof(GeometryNET.DPoint3d);
            }
        }

        object IValueProvider.ValueAsObject
        {
            get
            {
                return Value;
            }
            set
            {
                // Throws InvalidCastException if the value is not a boxed DPoint3d, and
                // NullReferenceException for null.
                Value = (GeometryNET.DPoint3d)value;
            }
        }

        #endregion
    }

    /// <summary>
    /// Abstract base class which controls the manipulation of geometric entities in user interface and logic.
    /// </summary>
    public abstract class GeometricRuleController<TRule> : GeometricRuleController where TRule : Bentley.RalmeNo.GeometryModel.BaseGeometricRule
    {
        private CivilModel m_civilModel;
        private int m_lastTransactionNumber;
        private TRule m_currentRule;

        private IObjectTracker m_objectSpace;

        /// <summary>
        /// Uses the rule and the geometric entity to update all existing holders.
        /// </summary>
        protected abstract void UpdateEntries();

        /// <summary>
        /// Initializes a new instance of the <see cref="GeometricRuleController"/> class for use with a new geometric rule and geometric entity.
        /// </summary>
        protected GeometricRuleController() : base(false)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="GeometricRuleController"/> class for use with an existing geometric rule.
        /// </summary>
        /// <param name="objectSpace">The object space in which the rule is tracked.</param>
        /// <param name="existingRule">The existing rule to be manipulated.</param>
        protected GeometricRuleController(IObjectTracker objectSpace, TRule existingRule) : base(true)
        {
            // Subscribes immediately, so CloseListeners must be called to stop updates and release
            // this controller from the tracker's event.
            m_objectSpace = objectSpace;
            m_objectSpace.ObjectChanged += new ObjectChangeEventHandler(objectSpace_ObjectChanged);
            m_currentRule = existingRule;
            // existingRule must not be null; its civil model is read here.
            m_civilModel = existingRule.CivilModel;
        }
        
        /// <summary>
        /// Gets or sets the current rule instance to be manipulated.
        /// </summary>
        public new TRule CurrentRule
        {
            get
            {
                return m_currentRule;
            }

            protected set
            {
                m_currentRule = value;
            }
        }

        /// <summary>
        /// Gets the geometric rule with its latest values as shown in the user interface.
        /// </summary>
        /// <returns>The <see cref="BaseGeometricRule"/> instance.</returns>
        protected override sealed BaseGeometricRule GetRule()
        {
            return m_currentRule;
        }
        
        /// <summary>
        /// Gets the related civil model.
        /// </summary>
        protected CivilModel CivilModel
        {
            get
            {
                return m_civilModel;
            }
        }

        /// <summary>
        /// Internal installer method which could be called internally by derived classes.
        /// If <see cref="CurrentRule"/> is null then derived classes have to create this object.
        /// </summary>
        /// <param name="objectSpace">The related object space.</param>
        /// <param name="civilModel">The related civil model.</param>
        protected void InstallInternal(IObjectTracker objectSpace, CivilModel civilModel)
        {
            // Calling this more than once, or after the existing-rule constructor, subscribes the
            // handler again on the new object space. Only the latest space is unsubscribed by
            // CloseListeners.
            m_objectSpace = objectSpace;
            m_objectSpace.ObjectChanged += new ObjectChangeEventHandler(objectSpace_ObjectChanged);
            m_civilModel = civilModel;
        }

        /// <summary>
        /// Calls UpdateEntries at most once per transaction number. It runs only for Update
        /// transactions that change either the rule itself or its target entity.
        /// </summary>
        private void objectSpace_ObjectChanged(object sender, Bentley.RalmeNo.Objects.ObjectChangeEventArgs e)
        {
            // We avoid handling the same transaction twice
            if (m_lastTransactionNumber == e.ObjectChangeInfo.TransactionNumber)
            {
                return;
            }

            // We are interested in updates only
            if (e.TransactionType != TransactionType.Action)
            {
                return;
            }

            // Without a rule there is no target to compare against.
            if (this.CurrentRule == null)
            {
                return;
            }

            Bentley.RalmeNo.GeometryModel.GeometricEntity geoEntity = null;
            // Check wheter the updated object belongs to the rule
            if (this.CurrentRule is BaseProfileEntityRule)
            {
                if ((this.CurrentRule as BaseProfileEntityRule).TargetProfileEntity != null)
                {
                    geoEntity = (this.CurrentRule as BaseProfileEntityRule).TargetProfileEntity;
                }
            }
            else if (this.CurrentRule is BaseLinElemHorizontalRule)
            {
                if ((this.CurrentRule as BaseLinElemHorizontalRule).TargetLinearEntity != null)
                {
                    geoEntity = (this.CurrentRule as BaseLinElemHorizontalRule).TargetLinearEntity;
                }
            }
            else if (this.CurrentRule is BaseLinEnt3dRule)
            {
                if ((this.CurrentRule as BaseLinEnt3dRule).TargetLinearEntity3d != null)
                {
                    geoEntity = (this.CurrentRule as BaseLinEnt3dRule).TargetLinearEntity3d;
                }
            }
            else if (this.CurrentRule is DTMEntityRule)
            {
                if ((this.CurrentRule as DTMEntityRule).TargetDTMEntity != null)
                {
                    geoEntity = (this.CurrentRule as DTMEntityRule).TargetDTMEntity;
                }
            }

            // With a null target, changes to the rule object are ignored as well, because the rule
            // comparison is nested inside this check.
            if (geoEntity != null)
            {
                bool isObjectUpdated = false;
                if (e.ObjectChangeInfo.CLRObject == geoEntity)
                {
                    isObjectUpdated = true;
                }

                TRule rule = this.CurrentRule;
                if (e.ObjectChangeInfo.CLRObject == rule)
                {
                    isObjectUpdated = true;
                }

                if (isObjectUpdated)
                {
                    UpdateEntries();
                    // The transaction number is recorded only after a handled update, so unrelated
                    // objects in the same transaction do not block a later matching change.
                    m_lastTransactionNumber = e.ObjectChangeInfo.TransactionNumber;
                }
            }
        }

        /// <summary>
        /// Gets the <see cref="ObjectSpace"/> to which CurrentRule is tracked.
        /// </summary>
        protected internal override sealed IObjectTracker ObjectSpace
        {
            get
            {
                return m_objectSpace;
            }
        }

        /// <summary>
        /// Closes listeners.
        /// </summary>
        protected sealed override void Close()
        {
            CloseListeners();
        }

        /// <summary>
        /// Closes listeners.
        /// </summary>
        public override void CloseListeners()
        {
            if (m_objectSpace != null)
            {
                // Removing a new delegate works because delegate equality compares target and
                // method, which match the subscribed handler. Only the current m_objectSpace is
                // detached.
                m_objectSpace.ObjectChanged -= new ObjectChangeEventHandler(objectSpace_ObjectChanged);                
            }
        }
    }

    /// <summary>
    /// Non-generic base exposing the rule as BaseGeometricRule. Derived controllers supply the
    /// rule, its GeometricSpace and the object space in which it is tracked.
    /// </summary>
    public abstract class GeometricRuleController : Bentley.RalmeNo.Objects.DomainObjectController
    {
        private static ILogger s_logger = LoggerManager.CreateLogger(typeof(GeometricRuleController).ToString());

        /// <summary>
        /// Gets the logger used for logging reasons.
        /// </summary>
        public static ILogger Log
        {
            get
            {
                return s_logger;
            }
        }

        private bool m_isInManipulationMode;

        /// <summary>
        /// Abstract method for getting the <see cref="BaseGeometricRule"/> instance with the latest values
        /// as shown in the user interface.
        /// </summary>
        /// <returns>The <see cref="BaseGeometricRule"/> instance.</returns>
        protected abstract BaseGeometricRule GetRule();

        /// <summary>
        /// Refreshes the <see cref="BaseGeometricRule"/> instance with the latest values as shown in the UI.
        /// </summary>
        public abstract void UpdateRule();
        
        /// <summary>
        /// Gets the <see cref="GeometricSpace"/> instance based on that the user manipulates the geometric rule.
        /// </summary>
        public abstract GeometricSpace GeometricSpace { get; }

        /// <summary>
        /// Initializes a new instance running in create or manipulation mode.
        /// </summary>
        internal GeometricRuleController(bool isInManipulationMode)
        {
            // True when constructed for an existing rule, false when a new rule is being created.
            m_isInManipulationMode = isInManipulationMode;
        }

        /// <summary>
        /// Gets the current rule to be manipulated.
        /// </summary>
        public BaseGeometricRule CurrentRule
        {
            get
            {
                return GetRule();
            }
        }

        /// <summary>
        /// Gets the domain object for the <see cref="DomainObjectController"/>.
        /// </summary>
        public override object DomainObject
        {
            get
            {
                return CurrentRule;
            }
        }

        /// <summary>
        /// Synchronizes the domain object
        /// </summary>
        public override void OnSynchronize()
        {
            // Ends a pending dynamic transaction before writing UI values into the rule, so the
            // persisted state is not part of a dynamic preview. Does nothing when there is no
            // rule.
            if (CurrentRule != null)
            {
                if (ObjectSpace.CurrentTransactionState.Mode == TransactionMode.Dynamic)
                {
                    ObjectSpace.EndDynamicTransaction();
                }

                UpdateRule();

                // Persisting follows UpdateRule so that the latest UI values are saved.
                ObjectSpace.PersistChanges(CurrentRule);
            }
        }

        /// <summary>
        /// Gets a value indicating whether the current controller is running in create or manipulation mode.
        /// </summary>
        public bool IsInManipulationMode
        {
            get
            {
                return m_isInManipulationMode;
            }
        }

        /// <summary>
        /// Gets the targeted geometric entity based on the current rule.
        /// </summary>
        public GeometricEntity TargetGeometricEntity
        {
            get
            {
                // Null when there is no current rule yet, for example in create mode before the
                // rule is built.
                if (this.CurrentRule != null)
                {
                    return this.CurrentRule.TargetGeometricEntity;
                }

                return null;
            }
        }

        /// <summary>
        /// Gets the related <see cref="IObjectTracker"/> in which the <see cref="Bentley.RalmeNo.GeometryModel.GeometricRuleController.CurrentRule"/> is tracked.
        /// </summary>
        protected internal abstract Bentley.RalmeNo.Objects.IObjectTracker ObjectSpace { get; }
    }
}
