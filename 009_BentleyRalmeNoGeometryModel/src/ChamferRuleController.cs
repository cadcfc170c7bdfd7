/*
 * Keeps the entry holders for a ChamferRule in step with that rule: radii, points, lengths,
 * transition values, chamfer type, method and sector. The holders are filled in a fixed order.
 * SetEntries copies whatever the rule already has, InitializeNullEntries gives every remaining
 * holder a default, and SetPassiveEntries marks which entries drive the geometry and refreshes the
 * passive ones from the rule's computed values. UpdateEntries repeats this sequence after
 * NullEntries clears the holders. The Set...Value methods change one input and switch the chamfer
 * method to match, while UpdateRule either builds a new rule or pushes the active inputs into the
 * existing one.
 */
extern alias AliasLINQ_4_3_2;

using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.LinearGeometry.Internal;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using System;
using System.Linq;

using Bentley.GeometryNET;
#pragma warning disable 1591
namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Rule controller for a chamfer complex transition rule. Assists with validating entries and generating the actual rule.
    /// </summary>
    public class ChamferRuleController : BackAndAheadElementsRuleController<ChamferRule>
    {

        #region Properties

        /// <summary>
        /// The radius holders are not cleared by NullEntries, so a radius holder survives a refresh
        /// unless SetEntries replaces it from the rule.
        /// </summary>
        private EntryHolder<RadiusEntry> m_backRadius;
        private EntryHolder<RadiusEntry> m_aheadRadius;

        /// <summary>
        /// The point holders may be created lazily by the StartPoint, EndPoint and NearPoint
        /// getters as well as by InitializeNullEntries.
        /// </summary>
        private PointEntryHolder m_startPoint;
        private PointEntryHolder m_endPoint;

        private EntryHolder<DistanceEntry> m_exitLength;
        private EntryHolder<DistanceEntry> m_approachLength;

        private EntryHolder<AngleEntry> m_linearTransitionAngle;
        private EntryHolder<SignedDistanceEntry> m_linearTransitionLength;
        private EntryHolder<SignedDistanceEntry> m_perpendicularTransitionLength;

        private PointEntryHolder m_nearPoint;

        /// <summary>
        /// These two options together decide which entries SetPassiveEntries marks as active.
        /// </summary>
        private OptionEntryHolder<OptionEntry<ChamferRule.ChamferType>> m_chamferType;
        private OptionEntryHolder<OptionEntry<ChamferRule.ChamferMethod>> m_chamferMethod;
        private OptionEntryHolder<OptionEntry<TransitionSector>> m_transitionSector;

        /// <summary>
        /// Stored by SetStartPointConstraint. While it stays null, the start-point properties fall
        /// back to the Point method and an empty constraint.
        /// </summary>
        ConstructionConstraint m_startPointConstraint;

        #endregion Properties

        #region ConstructionInitialization

        public ChamferRuleController()
        {
            // Every holder gets its default here, because no rule is passed to this constructor.
            // SetPassiveEntries is not run, so passive flags keep whatever the holders start with.
            InitializeNullEntries(); // since the entry holders are general types, nulling them won't work, so set the entries
            SetEntries1();
        }

        public ChamferRuleController(IObjectTracker objectSpace, ChamferRule chamferRule) : base(objectSpace, chamferRule,SpiralType.Biquadratic)
        {
            try
            {
                // Running InitializeNullEntries in finally fills every holder SetEntries did not
                // copy with a default, even if SetEntries throws part way.
                SetEntries();
            }
            finally
            {
                InitializeNullEntries();
            }
            // Runs only after all holders exist, since it dereferences each of them and reads
            // CurrentRule.
            SetPassiveEntries();
        }

        #endregion ConstructionInitialization

        #region Entries

        public EntryHolder<RadiusEntry> BackRadius
        {
            get { return m_backRadius; }
        }

        public EntryHolder<RadiusEntry> AheadRadius
        {
            get { return m_aheadRadius; }
        }

        public OptionEntryHolder<OptionEntry<TransitionSector>> TransitionSector
        {
            get { return m_transitionSector; }
        }

        public PointEntryHolder StartPoint
        {
            get
            {
                // The field is passed by reference so the helper can assign it before the holder
                // is returned.
                PointEntryHolder.CreateIfUndefined(ref m_startPoint, this);
                return m_startPoint;
            }
        }

        public PointEntryHolder EndPoint
        {
            get
            {
                PointEntryHolder.CreateIfUndefined(ref m_endPoint, this);
                return m_endPoint;
            }
        }
        public PointEntryHolder NearPoint
        {
            get
            {
                PointEntryHolder.CreateIfUndefined(ref m_nearPoint, this);
                return m_nearPoint;
            }
        }

        public EntryHolder<DistanceEntry> ExitLength
        {
            get { return m_exitLength; }
        }

        public EntryHolder<DistanceEntry> ApproachLength
        {
            get { return m_approachLength; }
        }

        public EntryHolder<SignedDistanceEntry> LinearTransitionLength
        {
            get { return m_linearTransitionLength; }
        }

        public EntryHolder<SignedDistanceEntry> PerpendicularTransitionLength
        {
            get { return m_perpendicularTransitionLength; }
        }

        public EntryHolder<AngleEntry> LinearTransitionAngle
        {
            get { return m_linearTransitionAngle; }
        }

        public OptionEntryHolder<OptionEntry<ChamferRule.ChamferType>> TransitionType
        {
            get { return m_chamferType; }
        }

        public OptionEntryHolder<OptionEntry<ChamferRule.ChamferMethod>> ChamferMetod
        {
            get { return m_chamferMethod; }
        }

        #endregion Entries

        #region EntryMethods

        /// <summary>
        /// Saves the start point construction constraint when the constraint is resolved
        /// </summary>
        /// <param name="pointConstraint"></param>
        public void SetStartPointConstraint(ConstructionConstraint pointConstraint)
        {
            m_startPointConstraint = pointConstraint;
        }

        /// <summary>
        ///  Get the start point construction method.
        /// </summary>
        public ConstructionConstraintMethod StartPointConstraintMethod
        {
            get
            {
                if (null == m_startPointConstraint)
                    return ConstructionConstraintMethod.Point;
                else
                    return m_startPointConstraint.Method;
            }
        }

        /// <summary>
        /// Retrieves the start point construction constraint, or if not a constraint, just returns a new one without a defined value.
        /// </summary>
        /// <returns></returns>
        public ConstructionConstraint StartPointConstraint
        {
            get
            {
                if (null == m_startPointConstraint)
                    return new ConstructionConstraint();
                else
                    return m_startPointConstraint;
            }
        }

        /// <summary>
        /// Sets the back radius by value, and updates the chamfer types appropriately
        /// </summary>
        /// <param name="val"></param>
        public void SetBackRadiusValue(double val)
        {
            // Changing the back radius also forces the chamfer type to Length. SetPassiveEntries
            // treats Length as the type where both radii are active inputs.
            m_backRadius.Entry.Value = val;
            m_backRadius.IsPassive = false;

            m_chamferType.Entry.Value = ChamferRule.ChamferType.Length;
            CurrentRule.SetChamferType(m_chamferType.Entry);

            // The controller's entry is attached to the rule only when the rule has no back radius
            // yet. Otherwise the rule keeps its existing radius entry.
            if (null == CurrentRule.BackRadius)
            {
                CurrentRule.SetBackRadius(m_backRadius.Entry);
            }

        }

        /// <summary>
        /// Sets the ahead radius by value
        /// </summary>
        /// <param name="val"></param>
        public void SetAheadRadiusValue(double val)
        {
            // Unlike the back radius, this does not change the chamfer type.
            m_aheadRadius.Entry.Value = val;            
            m_aheadRadius.IsPassive = false;

            if (null == CurrentRule.AheadRadius)
            {
                CurrentRule.SetAheadRadius(m_aheadRadius.Entry);
            }
        }

        /// <summary>
        /// Sets the start point based on the point holder's current entry
        /// </summary>
        public void SetStartPoint()
        {
            // Setting either end point switches the method to ApproachExitLengths. The point entry
            // is attached only if the rule has no start point yet.
            ChamferMetod.Entry.Value = ChamferRule.ChamferMethod.ApproachExitLengths;
            if (null == CurrentRule.StartPoint)
            {
                CurrentRule.SetStartPoint(m_startPoint.Entry);
            }
            
        }

        /// <summary>
        /// Sets the end point based on the point holder's current entry
        /// </summary>
        public void SetEndPoint()
        {
            ChamferMetod.Entry.Value = ChamferRule.ChamferMethod.ApproachExitLengths;
            if (null == CurrentRule.EndPoint)
            {
                CurrentRule.SetEndPoint(m_endPoint.Entry);
            }
            
        }

        /// <summary>
        /// Sets the chamfer type option based on the selected index. Also updates the chamfer transition type based on the index
        /// </summary>
        /// <param name="val"></param>
        public void SetChamferTypeValue(int val)
        {
            // Index mapping: 0 is Unspecified, 1 is Length, 2 is Deflection and 3 is
            // Perpendicular. Any other index leaves the type unchanged, but the current type is
            // still pushed to the rule.
            switch (val)
            {
                case 0:
                    m_chamferType.Entry.Value = ChamferRule.ChamferType.Unspecified;
                    break;
                case 1:
                    m_chamferType.Entry.Value = ChamferRule.ChamferType.Length;
                    break;
                case 2:
                    m_chamferType.Entry.Value = ChamferRule.ChamferType.Deflection;
                    break;
                case 3:
                    m_chamferType.Entry.Value = ChamferRule.ChamferType.Perpendicular;
                    break;
				
            }
            CurrentRule.SetChamferType(m_chamferType.Entry);

        }

        /// <summary>
        /// Sets the chamfer method based on the selected index
        /// </summary>
        /// <param name="val"></param>
        public void SetChamferMethodValue(int val)
        {
            // The indices are not in enum order: 0 is None, 1 is Length, 2 is PerpendicularLength,
            // 3 is LengthAngle and 5 is ApproachExitLengths. Index 4 or any other value leaves the
            // method unchanged.
            switch (val)
            {
                case 0:
                    m_chamferMethod.Entry.Value = ChamferRule.ChamferMethod.None;
                    break;
                case 1:
                    m_chamferMethod.Entry.Value = ChamferRule.ChamferMethod.Length;
                    break;
                case 5:
                    m_chamferMethod.Entry.Value = ChamferRule.ChamferMethod.ApproachExitLengths;
                    break;
                case 3:
                    m_chamferMethod.Entry.Value = ChamferRule.ChamferMethod.LengthAngle;
                    break;
                case 2:
                    m_chamferMethod.Entry.Value = ChamferRule.ChamferMethod.PerpendicularLength;
                    break;
            }
            CurrentRule.SetChamferType(m_chamferType.Entry);
        }

        /// <summary>
        /// Permanently sets the linear transition angle
        /// </summary>
        /// <param name="val"></param>
        public void SetLinearTransitionAngleValue(AngleEntry val)
        {
            // Selecting the angle switches the method to LengthAngle. The controller's angle
            // holder entry is handed to the rule only when the rule has no angle yet.
            ChamferMetod.Entry.Value = ChamferRule.ChamferMethod.LengthAngle;

            if (null == CurrentRule.LinearTransitionAngle)
            {
                CurrentRule.SetLinearTransitionAngle(m_linearTransitionAngle.Entry);
            }
        }

        /// <summary>
        /// Permanently sets the linear transition length
        /// </summary>
        /// <param name="val"></param>
        public void SetLinearTransitionLengthValue(SignedDistanceEntry val)
        {
            // Selecting a linear length switches the method to Length. The rule receives the
            // controller's entry only if its slot is empty.
            ChamferMetod.Entry.Value = ChamferRule.ChamferMethod.Length;

            if (null == CurrentRule.LinearTransitionLength)
            {
                CurrentRule.SetLinearTransitionLength(m_linearTransitionLength.Entry);
            }
        }

        /// <summary>
        /// Permanently sets the perpendicular transition length
        /// </summary>
        /// <param name="val"></param>
        public void SetPerpendicularTransitionLengthValue(SignedDistanceEntry val)
        {
            // Selecting a perpendicular length switches the method to PerpendicularLength, with
            // the same only-if-empty rule for the entry.
            ChamferMetod.Entry.Value = ChamferRule.ChamferMethod.PerpendicularLength;

            if (null == CurrentRule.PerpendicularTransitionLength)
            {
                CurrentRule.SetPerpendicularTransitionLength(m_perpendicularTransitionLength.Entry);
            }
        }

        /// <summary>
        /// Permanently sets the exit length
        /// </summary>
        /// <param name="val"></param>
        public void SetExitLengthValue(DistanceEntry val)
        {
            // Unlike the other setters, this one also writes the method entry onto the rule. It
            // passes the exit length entry to the rule without first checking for an existing one.
            ChamferMetod.Entry.Value = ChamferRule.ChamferMethod.ApproachExitLengths;
            CurrentRule.ChamferMetod = ChamferMetod.Entry;
            CurrentRule.SetExitLength(m_exitLength.Entry);
        }

        /// <summary>
        /// Permanently sets the approach length
        /// </summary>
        /// <param name="val"></param>
        public void SetApproachLengthValue(DistanceEntry val)
        {
            // The approach length entry is passed to the rule unconditionally, and the chamfer
            // method is left as it is.
            CurrentRule.SetApproachLength(m_approachLength.Entry);
        }

        #endregion EntryMethods

        /// <summary>
        /// The method is first reset to ApproachExitLengths, and for a new rule the type to Length,
        /// so a new rule is always built with that method; for an existing rule the active
        /// transition entry then overrides it.
        /// </summary>
        public override void UpdateRule()
        {

            // The type is forced to Length only for a new rule. An existing rule keeps the type
            // already held in the entry.
            if (null == CurrentRule)
                TransitionType.Entry.Value = ChamferRule.ChamferType.Length;
            ChamferMetod.Entry.Value = ChamferRule.ChamferMethod.ApproachExitLengths;

            if (null == CurrentRule)
            {
                CurrentRule = new ChamferRule(this.CivilModel,
                                               this.BackElement,
                                               this.AheadElement,
                                               BackOffset.Entry,
                                               AheadOffset.Entry,
                                               this.m_backRadius.Entry,
                                               this.m_aheadRadius.Entry,
                                               this.StartPoint.Entry,
                                               this.EndPoint.Entry,
                                               this.LinearTransitionLength.Entry,
                                               this.LinearTransitionAngle.Entry,
                                               this.PerpendicularTransitionLength.Entry,
                                               this.ChamferMetod.Entry,
                                               this.TransitionSector.Entry,
                                               TruncateOption.Entry,
                                               this.m_factory,
                                               this.m_constrainedPointFactory);
            }
            else
            {
                // For an existing rule, the first active entry in the order angle, linear length,
                // perpendicular length picks the method. If all three are passive, the method
                // stays ApproachExitLengths from above.
                if (!this.LinearTransitionAngle.IsPassive)
                {
                    this.ChamferMetod.Entry.Value = ChamferRule.ChamferMethod.LengthAngle;
                }
                else if (!this.LinearTransitionLength.IsPassive)
                {
                    this.ChamferMetod.Entry.Value = ChamferRule.ChamferMethod.Length;
                }
                else if (!this.PerpendicularTransitionLength.IsPassive)
                {
                    this.ChamferMetod.Entry.Value = ChamferRule.ChamferMethod.PerpendicularLength;
                }

                ChamferRule chamferRule = this.CurrentRule;

                // The near point value and the sector value are copied on every update, whichever
                // chamfer method is in force.
                chamferRule.SetNearPoint(this.NearPoint.Entry.Value);
                chamferRule.ChamferSector.Value = this.TransitionSector.Entry.Value;

                // Start side: an active approach length wins over the start point. Either is
                // attached only when the rule's matching slot is still empty, so an existing value
                // on the rule is not replaced here.
                if (!this.ApproachLength.IsPassive)
                {
                    if (null == chamferRule.ApproachLength)
                    {
                        chamferRule.SetApproachLength(this.ApproachLength.Entry);
                    }
                }
                else
                {
                    if (null == chamferRule.StartPoint)
                    {
                      chamferRule.SetStartPoint(this.StartPoint.Entry);
                    }
                }

                // End side follows a fixed priority: exit length, then linear angle, then linear
                // length, then perpendicular length, and finally the end point when all of those
                // are passive. For example, with exit length passive and angle active, only the
                // angle is considered.
                if (!this.ExitLength.IsPassive)
                {
                    if (null == chamferRule.ExitLength)
                    {
                        chamferRule.SetExitLength(this.ExitLength.Entry);
                    }
                }
                else if (!this.LinearTransitionAngle.IsPassive)
                {
                    if (null == chamferRule.LinearTransitionAngle)
                    {
                        chamferRule.SetLinearTransitionAngle(this.LinearTransitionAngle.Entry);
                    }
                }
                else if (!this.LinearTransitionLength.IsPassive)
                {
                    if (null == chamferRule.LinearTransitionLength)
                    {
                        chamferRule.SetLinearTransitionLength(this.LinearTransitionLength.Entry);
                    }
                }
                else if (!this.PerpendicularTransitionLength.IsPassive)
                {
                    if (null == chamferRule.PerpendicularTransitionLength)
                    {
                        chamferRule.SetPerpendicularTransitionLength(this.PerpendicularTransitionLength.Entry);
                    }
                }
                else
                {
                    if (null == chamferRule.EndPoint)
                    {
                        chamferRule.SetEndPoint(this.EndPoint.Entry);
                    }
                }


            }
            
        }

        private void SetEntries1()
        {
        }

        /// <summary>
        /// Any nulled entries from cache UpdateEntries are made here
        /// </summary>
        private void SetEntries()
        {
            // Each value present on the rule is copied into a new holder through ShallowCopy and a
            // cast to the holder's entry type. Slots that are null on the rule leave the field as
            // it was, for InitializeNullEntries to fill.
            if (null != CurrentRule.BackRadius)
            {
                m_backRadius = new EntryHolder<RadiusEntry>((RadiusEntry)CurrentRule.BackRadius.ShallowCopy());
            }

            if (null != CurrentRule.AheadRadius)
            {
                m_aheadRadius = new EntryHolder<RadiusEntry>((RadiusEntry)CurrentRule.AheadRadius.ShallowCopy());
            }

            // CurrentRule is dereferenced with no null check, so this needs a rule. The sector
            // holder is always rebuilt around the rule's own sector entry.
            m_transitionSector = new OptionEntryHolder<OptionEntry<TransitionSector>>(CurrentRule.ChamferSector);

            if (null != CurrentRule.StartPoint)
            {
                m_startPoint = PointEntryHolder.CreateFromShallowCopy(CurrentRule.StartPoint, this);
            }

            if (null != CurrentRule.EndPoint)
            {
                m_endPoint = PointEntryHolder.CreateFromShallowCopy(CurrentRule.EndPoint,this);
            }


            if (null != CurrentRule.ApproachLength)
            {
                m_approachLength = new EntryHolder<DistanceEntry>((DistanceEntry)CurrentRule.ApproachLength.ShallowCopy());
            }

            if (null != CurrentRule.ExitLength)
            {
                m_exitLength = new EntryHolder<DistanceEntry>((DistanceEntry)CurrentRule.ExitLength.ShallowCopy());
            }

            if (null != CurrentRule.LinearTransitionLength)
            {
                m_linearTransitionLength = new EntryHolder<SignedDistanceEntry>((SignedDistanceEntry)CurrentRule.LinearTransitionLength.ShallowCopy());
            }

            if (null != CurrentRule.PerpendicularTransitionLength)
            {
                m_perpendicularTransitionLength = new EntryHolder<SignedDistanceEntry>((SignedDistanceEntry)CurrentRule.PerpendicularTransitionLength.ShallowCopy());
            }

            if (null != CurrentRule.LinearTransitionAngle)
            {
                m_linearTransitionAngle = new EntryHolder<AngleEntry>((AngleEntry)CurrentRule.LinearTransitionAngle.ShallowCopy());
            }

            // The type and method holders wrap the rule's option entries directly rather than
            // shallow copies.
            if (null != CurrentRule.TransitionType)
            {
                m_chamferType = new OptionEntryHolder<OptionEntry<ChamferRule.ChamferType>>(CurrentRule.TransitionType);
            }

            if (null != CurrentRule.ChamferMetod)
            {
                m_chamferMethod = new OptionEntryHolder<OptionEntry<ChamferRule.ChamferMethod>>(CurrentRule.ChamferMetod);
            }
        }

        /// <summary>
        /// Sets any entries that can't be copied to null, to be recreated later.
        /// </summary>
        private void NullEntries()
        {
            // The radius holders are not cleared here, so after a refresh they keep their previous
            // holder unless the rule supplies a value.
            m_transitionSector = null;
            
            m_startPoint = null;
            m_endPoint = null;
            m_nearPoint = null;

            m_approachLength = null;
            m_exitLength = null;

            m_linearTransitionLength = null;
            m_perpendicularTransitionLength = null;
            m_linearTransitionAngle = null;

            m_chamferType = null;
            m_chamferMethod = null;
        }

        /// <summary>
        /// Initializes any entries that could not be initialized in the original constructor
        /// </summary>
        private void InitializeNullEntries()
        {
            if (null != CurrentRule)
            {   
                TwoDSpace reference = CurrentRule.TargetTwoDSpace;
            }

            if (null == m_transitionSector)
            {
                // Defaults: sector Normal, zero radii and lengths, a right-angle (π/2 radians)
                // transition angle, chamfer type Length and chamfer method Length. Each default is
                // applied only when its field is still null, so values copied by SetEntries are
                // kept.
                m_transitionSector = new OptionEntryHolder<OptionEntry<TransitionSector>>(new OptionEntry<TransitionSector>(Bentley.RalmeNo.LinearGeometry.ComplexConstructions.TransitionSector.Normal));
            }

            if (null == m_backRadius)
            {
                m_backRadius = new EntryHolder<RadiusEntry>(new RadiusEntry(0.0));
            }

            if (null == m_aheadRadius)
            {
                m_aheadRadius = new EntryHolder<RadiusEntry>(new RadiusEntry(0.0));
            }

            PointEntryHolder.CreateIfUndefined(ref m_startPoint, this);
            PointEntryHolder.CreateIfUndefined(ref m_endPoint, this);
            PointEntryHolder.CreateIfUndefined(ref m_nearPoint, this);

            if (null == m_exitLength)
            {
                m_exitLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
            }

            if (null == m_approachLength)
            {
                m_approachLength = new EntryHolder<DistanceEntry>(new DistanceEntry(0.0));
            }

            if (null == m_linearTransitionLength)
            {
                m_linearTransitionLength = new EntryHolder<SignedDistanceEntry>(new SignedDistanceEntry(0.0));
            }

            if (null == m_perpendicularTransitionLength)
            {
                m_perpendicularTransitionLength = new EntryHolder<SignedDistanceEntry>(new SignedDistanceEntry(0.0));
            }

            if (null == m_linearTransitionAngle)
            {
                m_linearTransitionAngle = new EntryHolder<AngleEntry>(new AngleEntry(Math.PI / 2));
            }

            if (null == m_chamferType)
            {
                m_chamferType = new OptionEntryHolder<OptionEntry<ChamferRule.ChamferType>>(new OptionEntry<ChamferRule.ChamferType>(ChamferRule.ChamferType.Length));
            }

            if (null == m_chamferMethod)
            {
                m_chamferMethod = new OptionEntryHolder<OptionEntry<ChamferRule.ChamferMethod>>(new OptionEntry<ChamferRule.ChamferMethod>(ChamferRule.ChamferMethod.Length));
            }

        }

        /// <summary>
        /// Sets the current entries to passive depending on the pre-set attributes
        /// </summary>
        private void SetPassiveEntries()
        {

            #region Initial passive settings
            
            // Radius activity follows the rule's chamfer type. With Length, both radii are active.
            // With Perpendicular, only the back radius is active. With Deflection or Unspecified,
            // both are passive.
            m_backRadius.IsPassive = CurrentRule.TransitionType.Value != ChamferRule.ChamferType.Length && CurrentRule.TransitionType.Value != ChamferRule.ChamferType.Perpendicular;
            m_aheadRadius.IsPassive = CurrentRule.TransitionType.Value != ChamferRule.ChamferType.Length;
            m_transitionSector.IsPassive = false;

            // First, each point, length and transition entry is active exactly when the rule
            // already holds that value. The chamfer method below can then override these flags.
            m_endPoint.IsPassive = null == CurrentRule.EndPoint;
            m_startPoint.IsPassive = null == CurrentRule.StartPoint;

            m_approachLength.IsPassive = null == CurrentRule.ApproachLength;
            m_exitLength.IsPassive = null == CurrentRule.ExitLength;

            m_linearTransitionLength.IsPassive = null == CurrentRule.LinearTransitionLength;
            m_perpendicularTransitionLength.IsPassive = null == CurrentRule.PerpendicularTransitionLength;
            m_linearTransitionAngle.IsPassive = null == CurrentRule.LinearTransitionAngle;
            #endregion
                       
            // ApproachExitLengths only makes the three transition entries passive, leaving
            // approach, exit and point activity as set from the rule. Each of the other three
            // methods activates its one transition entry and makes every other point and length
            // entry passive.
            if (m_chamferMethod.Entry.Value == ChamferRule.ChamferMethod.ApproachExitLengths)
            {
                m_linearTransitionLength.IsPassive = true;
                m_linearTransitionAngle.IsPassive = true;
                m_perpendicularTransitionLength.IsPassive = true;
            }
            else if (m_chamferMethod.Entry.Value == ChamferRule.ChamferMethod.Length)
            {
                m_linearTransitionLength.IsPassive = false;
                m_linearTransitionAngle.IsPassive = true;
                m_perpendicularTransitionLength.IsPassive = true;
                m_approachLength.IsPassive = true;
                m_exitLength.IsPassive = true;
                m_endPoint.IsPassive = true;
                m_startPoint.IsPassive = true;
            }
            else if (m_chamferMethod.Entry.Value == ChamferRule.ChamferMethod.LengthAngle)
            {
                m_linearTransitionAngle.IsPassive = false;
                m_linearTransitionLength.IsPassive = true;
                m_perpendicularTransitionLength.IsPassive = true;
                m_approachLength.IsPassive = true;
                m_exitLength.IsPassive = true;
                m_endPoint.IsPassive = true;
                m_startPoint.IsPassive = true;
            }
            else if (m_chamferMethod.Entry.Value == ChamferRule.ChamferMethod.PerpendicularLength)
            {
                m_perpendicularTransitionLength.IsPassive = false;
                m_linearTransitionLength.IsPassive = true;
                m_linearTransitionAngle.IsPassive = true;
                m_approachLength.IsPassive = true;
                m_exitLength.IsPassive = true;
                m_endPoint.IsPassive = true;
                m_startPoint.IsPassive = true;
            }

            // Passive entries are refreshed from the values the rule computes, so the controller
            // shows the geometry's current results rather than stale inputs.
            if (m_linearTransitionAngle.IsPassive)
            {
                m_linearTransitionAngle.Entry.Value = CurrentRule.GetLinearTransitionAngle();
            }
            if (m_linearTransitionLength.IsPassive)
            {
                m_linearTransitionLength.Entry.Value = CurrentRule.GetLinearTransitionLength();
            }
            if (m_perpendicularTransitionLength.IsPassive)
            {
                m_perpendicularTransitionLength.Entry.Value = CurrentRule.GetPerpendicularTransitionLength();
            }
            if (m_exitLength.IsPassive)
            {
                m_exitLength.Entry.Value = CurrentRule.GetExitLength();
            }
            if (m_approachLength.IsPassive)
            {
                m_approachLength.Entry.Value = CurrentRule.GetApproachLength();
            }

            // Both points are always overwritten with the target linear entity's base geometry
            // start and end coordinates, whether they are active or passive.
            m_startPoint.Entry.Value = this.CurrentRule.TargetLinearEntity.BaseGeometry.StartPoint.Coordinates;
            m_endPoint.Entry.Value = this.CurrentRule.TargetLinearEntity.BaseGeometry.EndPoint.Coordinates;
        }

        /// <summary>
        /// Updates the entries
        /// </summary>
        protected override void UpdateEntries()
        {
            try
            {
                // Clearing first means SetEntries rebuilds only the holders the rule has values
                // for. InitializeNullEntries then defaults the rest even if SetEntries throws.
                // SetPassiveEntries must come last because it dereferences every holder.
                NullEntries();                                          // Null the entries that can't be copied upon each cache trim
                SetEntries();                                           // Set the entries that were nulled
            }
            finally
            {
                InitializeNullEntries();
            }

            SetPassiveEntries();
        }

        /// <summary>
        /// Ensures currently passive entry holders that were set to a new value during the output process are set to the new values
        /// </summary>
        private void UpdatePassiveEntries()
        {
            if (m_linearTransitionAngle.IsPassive)
            {
                m_linearTransitionAngle.Entry.SetParameter(new AngleParameter(CurrentRule.GetLinearTransitionAngle()));
            }
            if (m_linearTransitionLength.IsPassive)
            {
                m_linearTransitionLength.Entry.SetParameter(new SignedDistanceParameter(CurrentRule.GetLinearTransitionLength()));
            }
            if (m_perpendicularTransitionLength.IsPassive)
            {
                m_perpendicularTransitionLength.Entry.SetParameter(new SignedDistanceParameter(CurrentRule.GetPerpendicularTransitionLength()));
            }
            if (m_exitLength.IsPassive)
            {
                m_exitLength.Entry.SetParameter(new DistanceParameter(CurrentRule.GetExitLength()));
            }
            if (m_approachLength.IsPassive)
            {
                m_approachLength.Entry.SetParameter(new DistanceParameter(CurrentRule.GetApproachLength()));
            }
        }

        #region overrides

        protected override ComplexLinElemToLinearEntity2dRule GetCompexRuleToInsertOnTrimmingBoth()
        {
            IComplexRule compexRule = null;
            
            // A rule is returned only when the target entity has no complex rule references and
            // the rules to amend on trimming back and on trimming ahead are the same non-null
            // object. Otherwise the result is null.
            if (!CurrentRule.TargetLinearEntity.HasComplexRuleReferences)   // if an existing rule was amended and not created, then this element already has a reference and under falls under Trim Both instead of Insert Both
            {
                IComplexRule curveComplexRuleToAmendBack = GetCompexRuleToAmendOnTrimmingBack();  
                IComplexRule curveComplexRuleToAmendAhead = GetCompexRuleToAmendOnTrimmingAhead();

                if((curveComplexRuleToAmendBack == curveComplexRuleToAmendAhead) && (null != curveComplexRuleToAmendBack))
                    compexRule = curveComplexRuleToAmendBack;

            }


            // The `as` cast yields null when the selected rule is not a
            // ComplexLinElemToLinearEntity2dRule.
            return compexRule as ComplexLinElemToLinearEntity2dRule;
        }

        #endregion overrides
    }
}
#pragma warning restore 1591
