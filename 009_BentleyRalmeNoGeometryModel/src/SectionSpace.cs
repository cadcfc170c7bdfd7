using System;
using System.Collections.Generic;
using System.Linq;

using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.EC.Persistence;
using Bentley.RalmeNo.GeometryModel.EC;

namespace Bentley.RalmeNo.GeometryModel
{
    //! Defines the cross-sections of a roadway design.
    //! <para>Each cross section, or station, represents a geometric slice perpendicular to the horizontal alignment.</para>
    //! <para>The underlying data across all stations is along a single dimension, the length of the horizontal alignment.</para>
    public abstract class SectionSpace : TwoDSpace, IModelRule
    {
        /// <summary>
        /// Last seen ReverseStatus of the linear definition. Evaluate compares it with the current
        /// status to detect a flip, reverses the space once, then stores the new status.
        /// </summary>
        private bool m_isReferenceReversed;
        /// <summary>
        /// Counts evaluations. Touch increments it on every Evaluate that has an object tracker,
        /// and TouchCount lets it be read or replaced directly.
        /// </summary>
        private int m_touchCount;
        private static bool runonce = false;
        /// <summary>
        /// Holds the LinearEntity2dInPlan that LinearDefinition casts and returns. It can be
        /// swapped wholesale through LinearEntityHolder.
        /// </summary>
        IObjectHolder m_linearElement = new ObjectHolder();
        /// <summary>
        /// Holds the LinearEntity2dNameSet used to name LinearEntity2dInSection entities. It is
        /// created in the linear-definition constructor, so the default constructor leaves it empty
        /// until LinearEntity2dNameSetHolder is assigned.
        /// </summary>
        IObjectHolder m_linearEntity2dNameSet = new ObjectHolder();
        /// <summary>
        /// Holds the ProfileEntityNameSet used to name profile entities. Like the linear name set,
        /// it is filled only by the linear-definition constructor or through its holder property.
        /// </summary>
        IObjectHolder m_profileEntityNameSet = new ObjectHolder();
        IObjectHolder m_pointElement2dSet = new ObjectHolder();
        /// <summary>
        /// Holds the ProfileByDTMOffsetRule for this space. SetProfileByDTMOffsetRule creates it,
        /// or SetDTMProfileOrCreateNewOneIfNotExist adopts it from an existing profile. Once set,
        /// neither method replaces it.
        /// </summary>
        private IObjectHolder m_dtmRuleHolder = new ObjectHolder();

        /// <summary>
        /// Implement a profile feature factory for a SectionSpace data type.
        /// </summary>
        private class ProfileEntityFactory : SectionSpaceProfileEntityFactory
        {
            /// <summary>
            /// Overridden Constructor
            /// </summary>
            public ProfileEntityFactory(SectionSpace sectionSpace)
                : base(sectionSpace)
            {
            }

            /// <summary>
            /// Creates the profile entity in the section space.
            /// </summary>
            protected override ProfileEntity CreateProfileEntity(SectionSpace sectionSpace, ProfileElement profileGeometry)
            {
                // Routes to the space's unnamed creator, so the profile is added to the space but
                // not entered in the profile name set.
                return sectionSpace.CreateProfileEntity(profileGeometry);
            }
        } // ProfileEntityFactory


        /// <summary>
        /// Implement a profile feature factory for a SectionSpace data type.
        /// </summary>
        private class FeaturizedProfileEntityFactory : SectionSpaceProfileEntityFactory
        {
            /// <summary>
            /// Passed unchanged to every name-set entry this factory causes.
            /// </summary>
            private IFeatureFactory m_featureFactory;
            /// <summary>
            /// Null selects the auto-naming creator with the "Profile-" prefix; otherwise every
            /// profile from this factory is registered under this one name.
            /// </summary>
            private string m_name;
            /// <summary>
            /// Overridden Constructor
            /// </summary>
            public FeaturizedProfileEntityFactory(SectionSpace sectionSpace, IFeatureFactory featureFactory)
                : base(sectionSpace)
            {
                // The name stays null here, so CreateProfileEntity takes the auto-named path.
                m_featureFactory = featureFactory;
            }

            /// <summary>
            /// Overridden Constructor
            /// </summary>
            public FeaturizedProfileEntityFactory(SectionSpace sectionSpace, String name, IFeatureFactory featureFactory)
                : base(sectionSpace)
            {
                m_featureFactory = featureFactory;
                m_name = name;
            }
            /// <summary>
            /// Creates the featurized profile entity in the section space.
            /// </summary>
            protected override ProfileEntity CreateProfileEntity(SectionSpace sectionSpace, ProfileElement profileGeometry)
            {
                // Picks the creator by whether a name was supplied. Both creators throw
                // ArgumentNullException if the geometry or the feature factory is null.
                if (m_name == null)
                    return sectionSpace.CreateFeaturizedProfileEntity(profileGeometry, m_featureFactory);
                else
                    return sectionSpace.CreateFeaturizedProfileEntity(m_name, profileGeometry, m_featureFactory);
            }
        } // FeaturizedProfileEntityFactory

        /// <summary>
        /// Implements a point factory for a SectionSpace data type.
        /// </summary>
        private class PointEntity2dFactory : IPointEntity2dFactory
        {
            /// <summary>
            /// The space that every point created by this factory is added to.
            /// </summary>
            private SectionSpace m_sectionSpace;

            /// <summary>
            /// Constructor
            /// </summary>
            internal PointEntity2dFactory(SectionSpace sectionSpace)
            {
                m_sectionSpace = sectionSpace;
            }

            /// <summary>
            /// Method to create PointEntity2d
            /// </summary>
            public PointEntity2d CreatePointEntity2d(DPoint3d pointElement)
            {
                // The created point is tagged as internal construction geometry and is not given a
                // name.
                return m_sectionSpace.CreatePointEntity2d(pointElement);
            }
            /// <summary>
            /// Method to create ConstrainedPointEntity2d
            /// </summary>
            public ConstrainedPointEntity2d CreateConstrainedPointEntity2d(int tag, BaseLinearEntity2dRule owner, LinearEntity2d baseElement, DPoint3d pointElement, bool useExtendedGeometry)
            {
                // The owner is cast down to BaseConstrainedPointOwnerRule, so passing any other
                // BaseLinearEntity2dRule throws InvalidCastException before anything is created.
                return m_sectionSpace.CreateConstrainedPointEntity2d(tag, (BaseConstrainedPointOwnerRule)owner, baseElement, pointElement, useExtendedGeometry);
            }
        } //! PointEntity2dFactory


        /// <summary>
        /// Implements a constrained point factory for a SectionSpace data type.
        /// </summary>
        private class ConstrainedPointEntity2dFactory : IConstrainedPointEntity2dFactory
        {
            /// <summary>
            /// The space that every constrained point created by this factory is added to.
            /// </summary>
            private SectionSpace m_sectionSpace;

            /// <summary>
            /// Constructor
            /// </summary>
            internal ConstrainedPointEntity2dFactory(SectionSpace sectionSpace)
            {
                m_sectionSpace = sectionSpace;
            }

            /// <summary>
            /// Method to create ConstrainedPointEntity2d
            /// </summary>
            public ConstrainedPointEntity2d CreateConstrainedPointEntity2d(int tag, BaseConstrainedPointOwnerRule owner, LinearEntity2d baseElement, DPoint3d pointElement, bool useExtendedGeometry)
            {
                // Forwards to the public creator; the point is added to the space without a name.
                return m_sectionSpace.CreateConstrainedPointEntity2d(tag, owner, baseElement, pointElement, useExtendedGeometry);
            }
            /// <summary>
            /// Method to create ConstrainedPointEntity2d
            /// </summary>
            public ConstrainedPointEntity2d CreateConstrainedPointEntity2d(int tag, BaseConstrainedPointOwnerRule owner, LinearEntity2d baseElement, LinearPoint pntOn)
            {
                // Overload that places the point by a LinearPoint on the base element instead of
                // by coordinates.
                return m_sectionSpace.CreateConstrainedPointEntity2d(tag, owner, baseElement, pntOn);
            }
        }

        /// <summary>
        /// Implements a linear feature factory for a SectionSpace data type.
        /// </summary>
        private class LinearEntity2dInSectionFactory : ILinearEntity2dFactory
        {
            /// <summary>
            /// The space that every linear entity created by this factory is added to.
            /// </summary>
            private SectionSpace m_sectionSpace;

            public LinearEntity2dInSectionFactory(SectionSpace sectionSpace)
            {
                m_sectionSpace = sectionSpace;
            }

            /// <summary>
            /// Entities from this factory are added unnamed, unlike those from the featurized
            /// factory.
            /// </summary>
            public LinearEntity2d CreateLinearEntity2d(LinearElement linearGeometry)
            {
                // Forwards to the private creator, which builds a LinearEntity2dInSection without
                // checking for null input.
                return m_sectionSpace.CreateLinearEntity2d(linearGeometry);
            }
        } // LinearEntity2dInSectionFactory



        /// <summary>
        /// Implements a linear feature factory for a SectionSpace data type.
        /// </summary>
        private class FeaturizedLinearEntity2dInSectionFactory : ILinearEntity2dFactory
        {
            /// <summary>
            /// Passed unchanged to each name-set entry this factory causes.
            /// </summary>
            private IFeatureFactory m_featureFactory;
            private SectionSpace m_sectionSpace;
            /// <summary>
            /// Null selects auto-naming with the "Element-" prefix; otherwise each entity is
            /// registered under this fixed name.
            /// </summary>
            private string m_name;

            public FeaturizedLinearEntity2dInSectionFactory(IFeatureFactory featureFactory, SectionSpace sectionSpace)
            {
                m_featureFactory = featureFactory;
                m_sectionSpace = sectionSpace;
            }

            public FeaturizedLinearEntity2dInSectionFactory(IFeatureFactory featureFactory, String name, SectionSpace sectionSpace)
            {
                m_featureFactory = featureFactory;
                m_sectionSpace = sectionSpace;
                m_name = name;
            }

            public LinearEntity2d CreateLinearEntity2d(LinearElement linearGeometry)
            {
                // Chooses the named or auto-named creator. Both throw ArgumentNullException on
                // null geometry or a null feature factory.
                if (m_name == null)
                    return m_sectionSpace.CreateFeaturizedLinearEntity2d(linearGeometry, m_featureFactory);
                else
                    return m_sectionSpace.CreateFeaturizedLinearEntity2d(m_name, linearGeometry, m_featureFactory);

            }
        } // FeaturizedLinearEntity2dInSectionFactory



        /// <summary>
        /// Returns a new ProfileEntityFactory.
        /// </summary>
        public BaseProfileEntityFactory GetProfileEntityFactory()
        {
            // Every call returns a new factory bound to this space; factories are not cached or
            // shared.
            return new ProfileEntityFactory(this);
        }
        /// <summary>
        /// Returns a new PointEntity2dFactory.
        /// </summary>
        public override IPointEntity2dFactory GetPointEntity2dFactory()
        {
            // New factory per call; points it creates are tagged as internal construction
            // geometry.
            return new PointEntity2dFactory(this);
        }
        /// <summary>
        /// Returns a new ConstrainedPointEntity2dFactory.
        /// </summary>
        public override IConstrainedPointEntity2dFactory GetConstrainedPointEntity2dFactory()
        {
            // New factory per call, bound to this space.
            return new ConstrainedPointEntity2dFactory(this);
        }
        /// <summary>
        /// Returns a new LinearEntity2dInSectionFactory.
        /// </summary>
        public override ILinearEntity2dFactory GetLinearEntity2dFactory()
        {
            // Same kind of factory as GetLinearEntity2dInSectionFactory; both produce unnamed
            // LinearEntity2dInSection entities.
            return new LinearEntity2dInSectionFactory(this);
        }
        /// <summary>
        /// Returns a new LinearEntity2dInSectionFactory.
        /// </summary>
        public ILinearEntity2dFactory GetLinearEntity2dInSectionFactory()
        {
            // Identical result to GetLinearEntity2dFactory, exposed without the override.
            return new LinearEntity2dInSectionFactory(this);
        }


        /// <summary>
        /// Returns a new FeaturizedLinearEntity2dInSectionFactory.
        /// </summary>
        public ILinearEntity2dFactory GetFeaturizedLinearEntity2dInSectionFactory(IFeatureFactory featureFactory)
        {
            return new FeaturizedLinearEntity2dInSectionFactory(featureFactory, this);
        }

        /// <summary>
        /// Returns a new FeaturizedLinearEntity2dInSectionFactory.
        /// </summary>
        public ILinearEntity2dFactory GetFeaturizedLinearEntity2dInSectionFactory(String name, IFeatureFactory featureFactory)
        {
            // Each entity created by the returned factory is registered under the same given name.
            return new FeaturizedLinearEntity2dInSectionFactory(featureFactory, name, this);
        }

        /// <summary>
        /// Returns a new FeaturizedProfileEntityFactory.
        /// </summary>
        public BaseProfileEntityFactory GetFeaturizedProfileEntityFactory(IFeatureFactory featureFactory)
        {
            return new FeaturizedProfileEntityFactory(this, featureFactory);
        }

        /// <summary>
        /// Returns a new FeaturizedProfileEntityFactory.
        /// </summary>
        public BaseProfileEntityFactory GetFeaturizedProfileEntityFactory(String name, IFeatureFactory featureFactory)
        {
            // Each profile created by the returned factory is registered under the same given
            // name.
            return new FeaturizedProfileEntityFactory(this, name, featureFactory);
        }

        /// <summary>
        /// This method creates a ProfileByDTMOffsetRule and assigns it to the m_dtmRuleHolder member,
        /// from then on everytime the ProfileByDTMOffsetRule is requested, this rule will be returned.
        /// </summary>
        private void SetProfileByDTMOffsetRule()
        {
            // The subclass decides through WantsDTMProfile; when it returns false, no drape rule
            // is ever created here.
            if (!WantsDTMProfile)
                return;

            // Makes repeated calls harmless: an existing or adopted rule is kept.
            if (m_dtmRuleHolder.ObjectReference != null)
                return;

            // With no geometric space or model yet, nothing is created and the holder stays empty,
            // so a later call such as the one in Evaluate tries again.
            if (LinearDefinition.GeometricSpace != null &&
                LinearDefinition.GeometricSpace.GeometricModel != null)
            {
                // Drapes a profile along the linear definition by vertical projection onto
                // triangles, with no adjustment. It passes an unfeaturized profile factory, so the
                // resulting profile is added without a name.
                m_dtmRuleHolder.ObjectReference = new ProfileByDTMOffsetRule(LinearDefinition.GeometricSpace.GeometricModel.CivilModel,
                                                    null, 
                                                    LinearDefinition,
                                                    new OptionEntry<PointSelectionOption>(PointSelectionOption.VerticalProject),
                                                    new OptionEntry<ProfileAdjustment>(ProfileAdjustment.None),
                                                    new OptionEntry<DTMDrapeOption>(DTMDrapeOption.Triangles),
                                         null, null, null, null, 
                                                    GetProfileEntityFactory());
            }
        }

        /// <summary>
        /// Defaults to requesting the DTM profile, subject to WantsDTMProfile.
        /// </summary>
        internal SectionSpace(LinearEntity2dInPlan linearDefinition)
            : this(linearDefinition, true)
        {
        }
        /// <summary>
        /// Order matters: m_linearElement must be set before SetProfileByDTMOffsetRule, which reads
        /// LinearDefinition.
        /// </summary>
        internal SectionSpace(LinearEntity2dInPlan linearDefinition, bool wantDtm)
        {
            m_linearEntity2dNameSet.ObjectReference = LinearEntity2dNameSet.Create();
            m_profileEntityNameSet.ObjectReference = ProfileEntityNameSet.Create();
            m_linearElement.ObjectReference = linearDefinition;

            // Seeds the reversal state so the first Evaluate reverses nothing unless the status
            // changes after construction.
            m_isReferenceReversed = linearDefinition.ReverseStatus;
            // Make sure linear element requires the civil handler in its ECObject form.
            linearDefinition.SetRequiresCivilHandler(true);

            // SetProfileByDTMOffsetRule reads the abstract WantsDTMProfile while the base
            // constructor is still running. The override therefore runs before any subclass
            // constructor body and must not depend on fields that body sets.
            if (wantDtm)
                SetProfileByDTMOffsetRule();

        }

        /// <summary>
        /// Implementation of Create ProfileEntity using profileElement
        /// </summary>
        private ProfileEntity CreateFeaturizedProfileEntity(String name, ProfileElement profileElement, IFeatureFactory factory)
        {
            // Named path: name, geometry and feature factory are all required.
            if (name == null)
                throw new ArgumentNullException("name");
            if (profileElement == null)
                throw new ArgumentNullException("profileElement");
            if (factory == null)
                throw new ArgumentNullException("factory");
            // The entity is added to the space and then registered in ProfileEntityNameSet under
            // the given name.
            ProfileEntity profileEntity = ProfileEntity.Create(profileElement);
            AddEntity(name, profileEntity, factory);
            return profileEntity;
        }

        /// <summary>
        /// Implementation of Create ProfileEntity using profileElement and featureFactory.
        /// </summary>
        private ProfileEntity CreateFeaturizedProfileEntity(ProfileElement profileElement, IFeatureFactory factory)
        {
            // Auto-named path: only geometry and feature factory are required.
            if (profileElement == null)
                throw new ArgumentNullException("profileElement");
            if (factory == null)
                throw new ArgumentNullException("factory");

            // The two-argument AddEntity registers the profile under the next free "Profile-"
            // name.
            ProfileEntity profileEntity = ProfileEntity.Create(profileElement);
            AddEntity(profileEntity, factory);
            return profileEntity;
        }
        /// <summary>
        /// Same as the auto-named overload but always uses DefaultFeatureFactory.Instance.
        /// </summary>
        private ProfileEntity CreateFeaturizedProfileEntity(ProfileElement profileElement)
        {
            if (profileElement == null)
                throw new ArgumentNullException("profileElement");

            ProfileEntity profileEntity = ProfileEntity.Create(profileElement);
            AddEntity(profileEntity, DefaultFeatureFactory.Instance);
            return profileEntity;
        }

        /// <summary>
        /// Unchecked and unnamed: the profile goes into the base collection only, with no name-set
        /// entry.
        /// </summary>
        private ProfileEntity CreateProfileEntity(ProfileElement profileElement)
        {
            ProfileEntity profileEntity = ProfileEntity.Create(profileElement);
            AddEntity(profileEntity);
            return profileEntity;
        }
        /// <summary>
        /// Implementation of create LinearEntity2d using LinearElement
        /// </summary>
        private LinearEntity2d CreateFeaturizedLinearEntity2d(String name, LinearElement linearElement, IFeatureFactory factory)
        {
            if (name == null)
                throw new ArgumentNullException("name");
            if (linearElement == null)
                throw new ArgumentNullException("linearElement");
            if (factory == null)
                throw new ArgumentNullException("factory");
            // Created as LinearEntity2dInSection, which is the type AddEntity tests for when
            // choosing the linear name set.
            LinearEntity2dInSection element = LinearEntity2dInSection.Create(linearElement);
            AddEntity(name, element, factory);
            return element;
        }

        /// <summary>
        /// Implementation of Create LinearEntity2d using LinearElement and featureFactory
        /// </summary>
        private LinearEntity2d CreateFeaturizedLinearEntity2d(LinearElement linearElement, IFeatureFactory factory)
        {
            if (linearElement == null)
                throw new ArgumentNullException("linearElement");
            if (factory == null)
                throw new ArgumentNullException("factory");

            // Registered under the next free "Element-" name with the given feature factory.
            LinearEntity2d element = LinearEntity2dInSection.Create(linearElement);
            AddEntity(element, factory);
            return element;
        }
        private LinearEntity2d CreateFeaturizedLinearEntity2d(LinearElement linearElement)
        {
            if (linearElement == null)
                throw new ArgumentNullException("linearElement");

            // Auto-named with DefaultFeatureFactory.Instance.
            LinearEntity2d element = LinearEntity2dInSection.Create(linearElement);
            AddEntity(element, DefaultFeatureFactory.Instance);
            return element;
        }
        private LinearEntity2d CreateLinearEntity2d(LinearElement linearElement)
        {
            // Added to the base collection only, with no name-set entry and no null check.
            LinearEntity2d element = LinearEntity2dInSection.Create(linearElement);
            AddEntity(element);
            return element;
        }
        /// <summary>
        /// Creates profile entity from existing profileEntity.
        /// </summary>
        public ProfileEntity CreateFeaturizedProfileEntityFromProfileEntity(String name, ProfileEntity profileEntity, IFeatureFactory factory)
        {
            // The name is not null-checked here; it is handed to ProfileEntityNameSet.Add as
            // given.
            if (profileEntity == null)
                throw new ArgumentNullException("profileEntity");
            if (factory == null)
                throw new ArgumentNullException("factory");
            // The existing entity goes through the named AddEntity, so it is added to the base
            // collection and entered in the profile name set.
            AddEntity(name, profileEntity, factory);
            return profileEntity;
        }

        /// <summary>
        /// Implementation of create PointEntity2d for Coordinates
        /// </summary>
        private PointEntity2d CreatePointEntity2d(DPoint3d coordinates)
        {
            // Free points are created here; ShiftAgenda later moves them because they are
            // unconstrained and not ConstrainedPointEntity2d.
            PointEntity2d point = PointEntity2d.Create(coordinates);
            // Marks the point as internal construction geometry.
            point.GeometryClass = GeometryClass.InternalConstruction;
            AddEntity(point);
            return point;
        }

        /// <summary>
        /// Create feature element for constrained point.
        /// </summary>
        public ConstrainedPointEntity2d CreateConstrainedPointEntity2d(int tag, BaseConstrainedPointOwnerRule owner, LinearEntity2d baseelement, DPoint3d pointElement,
            bool geometry)
        {
            // Added without a name. ShiftAgenda skips constrained points, so their X is never
            // shifted directly.
            ConstrainedPointEntity2d constrainedPntFeature = ConstrainedPointEntity2d.Create(tag, owner, baseelement, pointElement, geometry);
            AddEntity(constrainedPntFeature);
            return constrainedPntFeature;
        }

        /// <summary>
        /// Create and add featurized constrained point.
        /// </summary>
        public ConstrainedPointEntity2d CreateConstrainedPointEntity2d(int tag, BaseConstrainedPointOwnerRule owner, LinearEntity2d baseelement, LinearPoint pntOn)
        {
            // Same as the coordinate overload, but the point is located by a LinearPoint on the
            // base element.
            ConstrainedPointEntity2d constrainedPntFeature = ConstrainedPointEntity2d.Create(tag, owner, baseelement, pntOn);
            AddEntity(constrainedPntFeature);
            return constrainedPntFeature;
        }

        /// <summary>
        /// Thin forwarder to the named AddEntity.
        /// </summary>
        private void AddFeaturizedElement(String name, GeometricEntity element, IFeatureFactory factory)
        {
            AddEntity(name, element, factory);
        }
        /// <summary>
        /// Thin forwarder to the auto-naming AddEntity.
        /// </summary>
        private void AddFeaturizedElement(GeometricEntity element, IFeatureFactory factory)
        {
            AddEntity(element, factory);
        }

        /// <summary>
        /// Calls from inside this class with a single entity resolve to this overload, which goes
        /// straight to TwoDSpace.AddEntity with no naming.
        /// </summary>
        private void AddEntity(GeometricEntity element)
        {
            base.AddEntity(element);
        }

        /// <summary>
        /// Returns the next available name for the given entity type and naming prefix.
        /// </summary>
        public String GetNextAvailableName
            (
            Type type,
            String namingPrefix
            )
        {
            // Compares exact types, so typeof(LinearEntity2dInSection) or any other subclass does
            // not match and falls through to the exception.
            if (type == typeof (ProfileEntity))
            {
                return ProfileEntityNameSet.GetNextAvailableName(namingPrefix);
            }

            else if (type == typeof (LinearEntity2d))
            {
                return LinearEntity2dNameSet.GetNextAvailableName(namingPrefix);
            }

            // Any type other than exactly ProfileEntity or LinearEntity2d ends here.
            throw new Exception("Not a geometric type.");
        }

        /// <summary>
        /// Returns LinearElement representing the linear definition.
        /// </summary>
        public LinearEntity2dInPlan LinearDefinition
        {
            get
            {
                // Returns null when the holder is empty; throws InvalidCastException if the holder
                // holds another type.
                return (LinearEntity2dInPlan) m_linearElement.ObjectReference;
            }
        }

        /// <summary>
        /// Returns the GeometricModel
        /// </summary>
        public override GeometricModel GeometricModel
        {
            get
            {
                // Null when there is no linear definition or it has no geometric space.
                if (LinearDefinition != null && LinearDefinition.GeometricSpace != null)
                {
                    return LinearDefinition.GeometricSpace.GeometricModel;
                }
                else
                {
                    if (!runonce)
                    {
                        runonce = true;
                    }
                }
                return null;
            }
        }

        /// <summary>
        /// Reverses every LinearEntity2d in the space and persists each one. Profiles and points
        /// are left as they are.
        /// </summary>
        private void ReverseSpace(IObjectTracker objectSpace)
        {
            IEnumerable<LinearEntity2d> hEntities = GetGeometricEntities<LinearEntity2d>();

            foreach (LinearEntity2d e in hEntities)
            {
                // Each entity reverses its own geometry; the tracker then records the change.
                e.Reverse();
                objectSpace.PersistChanges(e);
            }
        }

        /// <summary>
        /// Returns an LinearEntity2dNameSet containing named LinearEntity2d features.
        /// </summary>
        public LinearEntity2dNameSet LinearEntity2dNameSet
        {
            get
            {
                // Null until the constructor or LinearEntity2dNameSetHolder supplies a set;
                // GetNextAvailableName and the auto-naming AddEntity then fail.
                return (LinearEntity2dNameSet)m_linearEntity2dNameSet.ObjectReference;
            }
        }

        /// <summary>
        /// Returns a ProfileEntityNameSet containing named ProfileEntity features.
        /// </summary>
        public ProfileEntityNameSet ProfileEntityNameSet
        {
            get
            {
                // Null until the constructor or ProfileEntityNameSetHolder supplies a set.
                return (ProfileEntityNameSet)m_profileEntityNameSet.ObjectReference;
            }
        }

        /// <summary>
        /// Make sure that the current DTMEntity is used in SectionSpace.    If there is no DTMEntity available for the profile then create a new DTM profile 
        /// </summary>
        public bool SetDTMProfileOrCreateNewOneIfNotExist()
        {
            // A rule already in the holder means nothing needs doing, and the method reports
            // false.
            ProfileByDTMOffsetRule dtmRuleHolder = m_dtmRuleHolder.ObjectReference as ProfileByDTMOffsetRule; ;
            // drape rule is already present, nothing has to be done
            if (dtmRuleHolder != null)
                return false;

            // Searches existing profiles for a drape rule against the model's default DTM and
            // adopts it. If several match, the last one visited stays in the holder.
            foreach (ProfileEntity p in GetGeometricEntities<ProfileEntity>())
            {
                if (p.GeometricRule is ProfileByDTMOffsetRule)
                {
                    ProfileByDTMOffsetRule drapeRule = p.GeometricRule as ProfileByDTMOffsetRule;

                    // This chain expects LinearDefinition, its geometric space and its model to be
                    // non-null whenever a drape profile exists; otherwise it throws
                    // NullReferenceException.
                    if (drapeRule != null
                        && LinearDefinition.GeometricSpace.GeometricModel.ThreeDSpace.DefaultDTMEntity != null
                        && LinearDefinition.GeometricSpace.GeometricModel.ThreeDSpace.DefaultDTMEntity.Equals(drapeRule.ReferenceSurfaceEntity))
                    {
                        // Marks the adopted rule as using the default DTM before storing it, so
                        // SetProfileByDTMOffsetRule below finds the holder filled and returns
                        // early.
                        drapeRule.SetAsDefaultDTM();
                        m_dtmRuleHolder.ObjectReference = drapeRule;
                    }
                }
            }
            // Creates a new drape rule only if none was adopted, WantsDTMProfile is true and a
            // geometric model exists.
            SetProfileByDTMOffsetRule();
            // Returns true whenever no rule was present at entry, even if none could be adopted or
            // created.
            return true;
        }

        /// <summary>
        /// Null until a drape rule has been created or adopted.
        /// </summary>
        internal ProfileByDTMOffsetRule DTMRule
        {
            get
            {
                return m_dtmRuleHolder.ObjectReference as ProfileByDTMOffsetRule;
            }
        }

        /// <summary>
        /// Read by SetProfileByDTMOffsetRule, including during base construction, to decide whether
        /// a drape profile rule is wanted.
        /// </summary>
        protected abstract Boolean WantsDTMProfile { get; }

        /// <summary>
        /// Returns true if SectionSpace refers to geometry which belongs to a closed alignment
        /// </summary>
        public bool IsOnClosedPlanGeometry
        {
            get
            {
                // False when there is no linear definition; BaseGeometry itself must be non-null.
                return (LinearDefinition != null && LinearDefinition.BaseGeometry.IsClosed);
            }
        }

        /// <summary>
        /// Gets parent Linear definition's station range length i.e. length of horizontal alignment.
        /// </summary>
        public double Extent
        {
            get
            {
                // Example: a linear definition whose base geometry is 500 long gives Extent 500;
                // with no definition it is 0.
                if (LinearDefinition != null)
                    return LinearDefinition.BaseGeometry.Length;
                else
                    return 0;
            }
        }

        /// <summary>
        /// Adds the given entity to the collection.
        /// </summary>
        protected void AddEntity(String name, GeometricEntity element, IFeatureFactory featureFactory)
        {
            // Every entity goes into the base collection. Only ProfileEntity and
            // LinearEntity2dInSection are also named; anything else stays unnamed.
            base.AddEntity(element);
            ProfileEntity profileEntity = element as ProfileEntity;
            if (profileEntity != null)
                ProfileEntityNameSet.Add(name, profileEntity, featureFactory);

            // Tests for LinearEntity2dInSection, not plain LinearEntity2d, so other linear entity
            // types are not named.
            LinearEntity2dInSection linearEntity2d = element as LinearEntity2dInSection;
                if (linearEntity2d != null)
                    LinearEntity2dNameSet.Add(name, linearEntity2d, featureFactory);
       }
        /// <summary>
        /// Auto-naming counterpart of the named AddEntity.
        /// </summary>
        private void AddEntity(GeometricEntity element, IFeatureFactory featureFactory)
        {
            // Resolves to the private single-argument overload, which adds without naming.
            AddEntity(element);
            ProfileEntity profileEntity = element as ProfileEntity;
            if (profileEntity != null)
            {
                String prefix = "Profile-";
                // The name set picks the next name not yet used for the prefix, so repeated calls
                // give distinct names.
                String name = ProfileEntityNameSet.GetNextAvailableName(prefix);
                ProfileEntityNameSet.Add(name, profileEntity, featureFactory);
            }

            LinearEntity2dInSection linearEntity2d = element as LinearEntity2dInSection;
            if (linearEntity2d != null)
            {
                String prefix = "Element-";
                // Same scheme for linear entities with the "Element-" prefix.
                String name = LinearEntity2dNameSet.GetNextAvailableName(prefix);
                LinearEntity2dNameSet.Add(name, linearEntity2d, featureFactory);
            }
        }

        

        /// <summary>
        /// Builds an agenda that maps the area from currentLengthOfArea to newLengthOfArea while
        /// shifting it.
        /// </summary>
        private ShiftAgenda GetShiftAndAdjustElementsAgenda(double startOfArea, double shift, double currentLengthOfArea, double newLengthOfArea)
        {
            return new ShiftAgenda(this, shift, startOfArea, currentLengthOfArea, newLengthOfArea);
        }

        /// <summary>
        /// Builds an agenda that translates the area by shift with ratio 1.
        /// </summary>
        private ShiftAgenda GetShiftElementsAgenda(double startOfArea, double shift, double lengthOfArea)
        {
            return new ShiftAgenda(this, shift, startOfArea, lengthOfArea);
        }

        /// <summary>
        /// Private class to help agenda processes
        /// </summary>
        private class ShiftAgenda
        {
            /// <summary>
            /// Filled once by GrabElements during construction; Apply moves these entities and
            /// never re-collects them.
            /// </summary>
            private List<PointEntity2d> m_listOfPointsToShift = new List<PointEntity2d>();
            private List<LinearEntity2d> m_listOfLinearEntity2dToShift = new List<LinearEntity2d>();
            private List<ProfileEntity> m_listOfProfileEntityToShift = new List<ProfileEntity>();
            /// <summary>
            /// Offset added at the area start.
            /// </summary>
            private double m_shift;
            /// <summary>
            /// Start of the area in old distances; stretched positions are measured from here.
            /// </summary>
            private double m_areaStart;
            /// <summary>
            /// Ratio of new to old area length; exactly 1 means pure translation. Example: old 100,
            /// new 120 gives 1.2.
            /// </summary>
            private double m_lengthRatio;

            /// <summary>
            /// Collects the unconstrained elements of the section space that lie in the given area.
            /// </summary>
            private void GrabElements(SectionSpace sectionSpace, double areaStart, double areaLength)
            {
                // Specific case when area is the complete range of the linear element.
                bool isAreaCompleteStart = Math.Abs(areaStart) < Double.Epsilon;
                // Double.Epsilon is the smallest positive double, so both tests hold only when
                // areaStart is exactly 0 and areaEnd exactly equals the current geometry length of
                // the linear definition.
                double areaEnd = areaStart + areaLength;
                bool isAreaCompleteEnd = (Math.Abs(areaEnd - sectionSpace.LinearDefinition.Geometry.Length)) < Double.Epsilon;

                // Each entity is classified by its first matching type, with points checked first,
                // then profiles, then linear entities.
                foreach (GeometricEntity entity in sectionSpace.GeometricEntities)
                {
                    // Entities flagged to skip the shift on the next persist are not collected.
                    if (entity.IsIgnoreShiftOnNextPersist())
                        continue;

                    PointEntity2d pointEntity = entity as PointEntity2d;
                    if (pointEntity != null)
                    {
                        // Only free points are collected; constrained points follow their owners.
                        if (!pointEntity.IsConstrained && !(pointEntity is ConstrainedPointEntity2d))
                        {
                            DPoint3d coords = pointEntity.Coordinates;
                            // Bounds are strict. For area 10 to 30, a point at X 10 is skipped.
                            // When the area starts at 0, the left test is waived entirely, so a
                            // point at X -2 is taken as well.
                            if ((coords.X > areaStart || isAreaCompleteStart) && (coords.X < areaEnd || isAreaCompleteEnd))
                            {
                                m_listOfPointsToShift.Add(pointEntity);
                            }
                        }
                        // Stops points from falling through to the profile and linear checks.
                        continue;
                    }
                    ProfileEntity profileEntity = entity as ProfileEntity;
                    if (profileEntity != null)
                    {
                        // Only free, stand-alone profiles are collected: not constrained, not
                        // based on a linear entity, not used by a complex profile, and with
                        // geometry.
                        if (!profileEntity.IsConstrained && (profileEntity.BaseLinearEntity2d == null) &&
                            !profileEntity.IsReferencedByComplexProfile && profileEntity.ProfileGeometry != null)
                        {
                            ProfileElement element = profileEntity.ProfileGeometry;
                            if (element != null)
                            {

                                DRange3d range = element.Range;
                                // A profile is classified by the midpoint of its X range. Example:
                                // a range of 20 to 50 gives 35, which lies inside area 30 to 60.
                                double middle = (range.Low.X + range.High.X) / 2;
                                if ((middle > areaStart || isAreaCompleteStart) && (middle < areaEnd || isAreaCompleteEnd))
                                {
                                    m_listOfProfileEntityToShift.Add(profileEntity);
                                }
                            }
                        }
                        continue;
                    }
                    // Constrained linear entities, or ones without geometry, are not collected.
                    LinearEntity2d linearEntity2d = entity as LinearEntity2d;
                    if (linearEntity2d != null && !linearEntity2d.IsConstrained && (linearEntity2d.Geometry != null))
                    {
                        LinearElement element = linearEntity2d.Geometry;
                        if (element != null)
                        {
                            DRange3d range = element.Range;
                            // Same midpoint rule as for profiles.
                            double middle = (range.Low.X + range.High.X) / 2;
                            if ((middle > areaStart || isAreaCompleteStart) && (middle < areaEnd || isAreaCompleteEnd))
                            {
                                m_listOfLinearEntity2dToShift.Add(linearEntity2d);
                            }
                        }
                    }
                }
            }

            /// <summary>
            /// Constructor for a plain shift of the area.
            /// </summary>
            /// <param name="sectionSpace"></param>
            /// <param name="shift"></param>
            /// <param name="areaStart"></param>
            public ShiftAgenda(SectionSpace sectionSpace, double shift, double areaStart, double areaLength)
            {
                // A ratio of 1 makes Apply use the plain translation branches.
                m_areaStart = areaStart;
                m_lengthRatio = 1;
                m_shift = shift;
                GrabElements(sectionSpace, areaStart, areaLength);
            }
            /// <summary>
            /// Constructor for a shift that also adjusts the length of the area.
            /// </summary>
            /// <param name="sectionSpace"></param>
            /// <param name="shift"></param>
            /// <param name="areaStart"></param>
            public ShiftAgenda(SectionSpace sectionSpace, double shift, double areaStart, double areaLength, double newAreaLength)
            {
                m_areaStart = areaStart;
                // A zero current length returns before GrabElements, so all lists stay empty and
                // Apply changes nothing.
                if (areaLength == 0)
                    return;
                // Example: current length 40 and new length 50 give a ratio of 1.25.
                m_lengthRatio = newAreaLength / areaLength;
                m_shift = shift;
                GrabElements(sectionSpace, areaStart, areaLength);
            }

            /// <summary>
            /// Applies all active elements of the agenda.
            /// </summary>
            /// <param name="objectTracker"></param>
            public void Apply(IObjectTracker objectTracker)
            {
                // Points, then linear entities, then profiles are moved, and each is persisted
                // right after its change.
                foreach (PointEntity2d pointEntity in m_listOfPointsToShift)
                {
                    DPoint3d coords = pointEntity.Coordinates;
                    // Exact comparison: any other ratio takes the stretching branch.
                    if (m_lengthRatio == 1)
                        coords.X += m_shift;
                    else
                    {
                        double d = coords.X - m_areaStart;
                        // Example: areaStart 100, shift 5, ratio 1.2, X 150 gives d 50 and a new X
                        // of 100 + 5 + 60 = 165.
                        coords.X = m_areaStart + m_shift + d * m_lengthRatio;
                    }
                    pointEntity.Coordinates = coords;
                    objectTracker.PersistChanges(pointEntity);
                }

                foreach (LinearEntity2d linearEntity2d in m_listOfLinearEntity2dToShift)
                {
                    LinearElement element = linearEntity2d.Geometry;
                    // Only the translation's X is set; Y and Z stay 0, so elevations are not
                    // changed.
                    DPoint3d origin = new DPoint3d(0, 0, 0);
                    if (m_lengthRatio == 1)
                        origin.X = m_shift;
                    else 
                    {
                        double d = element.Range.Low.X - m_areaStart;
                        // Moves the element's low X to where the stretch maps it, without scaling
                        // the element. Example: areaStart 100, low X 150, shift 5, ratio 1.2 gives
                        // origin 5 + 50 × 0.2 = 15, so the low X goes from 150 to 165, matching
                        // the point formula.
                        origin.X = m_shift + d * (m_lengthRatio - 1);
                    }
                    DTransform3d translation = DTransform3d.FromTranslation(origin);
                    // Transform returns a new element, which is assigned back to the entity.
                    element = element.Transform(translation);
                    linearEntity2d.AssignGeometry(element);
                    objectTracker.PersistChanges(linearEntity2d);
                }

                foreach (ProfileEntity profileEntity in m_listOfProfileEntityToShift)
                {
                    ProfileElement element = profileEntity.ProfileGeometry;
                    double d = 0;
                    if (m_lengthRatio == 1)
                        d = m_shift;
                    else
                    {
                        double panel = element.Range.Low.X - m_areaStart;
                        // Same low-X mapping as for linear entities, used as the X offset of the
                        // shifted profile.
                        d = m_shift + panel * (m_lengthRatio - 1);
                    }
                    // The profile returns a shifted copy, which is then assigned back to the
                    // entity.
                    element = element.GetShiftedProfileAlongX(d);


                    profileEntity.AssignGeometry(element);
                    objectTracker.PersistChanges(profileEntity);
                }
            }
        }
        /// <summary>
        /// Rebuilds positions after the alignment changed. Each match pairs an old distance
        /// (Value1) with a new distance (Value2). Matched runs are translated by their offset, and
        /// the gaps between them are stretched to their new length.
        /// </summary>
        private void ShiftAndAdjustProfile(IObjectTracker objectTracker, LinearElement snapShotGeometry, LinearElement thisGeometry)
        {
            List<ShiftAgenda> agendas = new List<ShiftAgenda>();

            // Matches are read in pairs: entry i starts a matched run and entry i + 1 ends it, so
            // the list is expected to hold an even count.
            IList<DoubleValuePair> dmatches = snapShotGeometry.GetDistanceAlongMatches(thisGeometry);
            double shiftValue = 0.0;
            double previousStop = 0.0;
            double previousNewStop = 0.0;
            // Handles the part before the first match. Example: first match old 10, new 15. An
            // open alignment shifts area 0 to 10 by 5; a closed one stretches it from 0 with ratio
            // 1.5 and no shift.
            if (dmatches.Count > 0 && dmatches[0].Value1 != 0)
            {
                shiftValue = dmatches[0].Value2 - dmatches[0].Value1;
                if (!IsOnClosedPlanGeometry)
                    agendas.Add(GetShiftElementsAgenda(0, shiftValue, dmatches[0].Value1));
                else
                    agendas.Add(GetShiftAndAdjustElementsAgenda(0, 0, dmatches[0].Value1, dmatches[0].Value2));

                previousStop = dmatches[0].Value1;
                previousNewStop = dmatches[0].Value2;
            }

            for (int i = 0; i < dmatches.Count; i += 2)
            {
                double start = dmatches[i].Value1;
                double newStart = dmatches[i].Value2;

                // Gap between the previous run's end and this run's start.
                double dist = start - previousStop;
                if (dist != 0)
                {
                    // The gap is stretched to its new length using the previous run's shift.
                    // Example: previous end old 40 new 45, this start old 60 new 70 gives length
                    // 20 to 25, ratio 1.25, shift 5.
                    agendas.Add(GetShiftAndAdjustElementsAgenda(previousStop, shiftValue, dist, newStart - previousNewStop));
                }
                // Remembers this run's end for the next gap and for the trailing section.
                previousStop = dmatches[i + 1].Value1;
                previousNewStop = dmatches[i + 1].Value2;

                shiftValue = newStart - start;

                // The matched run itself is translated by its own offset.
                agendas.Add(GetShiftElementsAgenda(start, shiftValue, previousStop - start));
            }
            // Handles what is left after the last match. An open alignment shifts it; a closed one
            // also stretches it to the new remaining length.
            if (previousStop < snapShotGeometry.Length)
            {
                if (!IsOnClosedPlanGeometry)
                    agendas.Add(GetShiftElementsAgenda(previousStop, shiftValue, snapShotGeometry.Length - previousStop));
                else
                    agendas.Add(GetShiftAndAdjustElementsAgenda(previousStop, shiftValue, snapShotGeometry.Length - previousStop, thisGeometry.Length - previousNewStop));
            }

            // Every agenda collected its entities in its constructor, before any Apply, so areas
            // are chosen from positions before this change moves anything.
            foreach (ShiftAgenda agenda in agendas)
            {
                agenda.Apply(objectTracker);
            }
        }
        /// <summary>
        /// The SectionSpace rule is not synchronizable.
        /// </summary>
        ISynchronizableRule IRule.AsSynchronizable
        {
            // Null means the rule system gets no synchronizable form of this rule.
            get { return null; }
        }
        /// <summary>
        /// Implements the rule: reacts to changes of the linear definition and then refreshes the
        /// space's own state.
        /// </summary>
        RuleEvaluationReport IModelRule.Evaluate(IObjectTracker objectTracker, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo transactionInfo)
        {
            foreach (ObjectChangeInfo objectChanged in changeEvents)
            {
                // A shift is run only for a change to this space's linear definition that carries
                // a binder SnapShot of its previous state, and only when a tracker is available.
                if (objectChanged.CLRObject == LinearDefinition
                    && objectChanged.PreviousStateSnapshot != null
                    && objectChanged.PreviousStateSnapshot is ECLinearEntity2dBinder.SnapShot
                    && objectTracker != null)
                {
                    // Compares old geometry from the snapshot with current geometry to move
                    // entities.
                    ShiftAndAdjustProfile(objectTracker, ((ECLinearEntity2dBinder.SnapShot)objectChanged.PreviousStateSnapshot).Geometry, this.LinearDefinition.Geometry);
                }
            }
            // Without a tracker nothing else is done, yet the report is still Accepted.
            if (objectTracker != null)
            {
                Touch();

                // A flip in reverse status since the last evaluation reverses every linear entity
                // once.
                if (m_isReferenceReversed != LinearDefinition.ReverseStatus)
                    ReverseSpace(objectTracker);
                // Stores the status so the same flip is not applied again.
                m_isReferenceReversed = LinearDefinition.ReverseStatus;
                // if the drape rule was already defined then SetDTMProfileOrCreateNewOneIfNotExist() will just return; 
                SetDTMProfileOrCreateNewOneIfNotExist();
                // Persists the space so the touch count, reversal flag and any new drape rule are
                // recorded.
                objectTracker.PersistChanges(this);
            }
            // Always Accepted; errors surface only as exceptions.
            return new RuleEvaluationReport(RuleProcessingStatus.Accepted);
        }

        /// <summary>
        /// Required interface method. always return Asynchron
        /// </summary>
        EvaluationMode IRule.EvaluationMode
        {
            // Evaluation is asynchronous.
            get { return EvaluationMode.Asynchronous; }
        }

        IEnumerable<RuleImpactOnTarget> IRule.GetImpactOnTargets()
        {
            // The only declared target is the space itself, as Modified.
            yield return new RuleImpactOnTarget(ChangeSetElementState.Modified, this);
        }

        bool IRule.HasImpact(ObjectChangeInfo changeInfo)
        {
            // Only application-data changes count; presentation-only changes do not trigger
            // evaluation.
            return changeInfo.IsOnApplicationData;
        }

        /// <summary>
        /// Currently SectionSpace rule does not require to be notified about presentation changes
        /// </summary>
        bool IRule.IsInterestedByPresentationChanges
        {
            // Presentation changes are ignored.
            get { return false; }
        }

        /// <summary>
        /// Currently SectionSpace rule does not exports a presentation.
        /// </summary>
        bool IRule.IsInterestedByChangeForPresentation
        {
            // No change for presentation is reported.
            get { return false; }
        }

        /// <summary>
        /// Not used for defined rule.
        /// </summary>
        RuleState IRule.RuleState
        {
            get
            {
                // Always reports Undefined; the setter discards any value.
                return RuleState.Undefined;
            }

            set
            {
            }
        }

        /// <summary>
        /// generates interests in the underlying LinearEntity2d data member.
        /// </summary>
        IEnumerable<RuleInterestReference> IRule.GetInterests()
        {
            // The single interest is the linear definition, which is what makes its changes reach
            // Evaluate.
            yield return new RuleInterestReference(LinearDefinition);
        }

        /// <summary>
        /// Returns false, meaning the rule registration into the logic is done for a specific instance of a section space. No default is done here.
        /// </summary>
        bool IRule.CanHaveManyInterests { get { return false; } }

        /// <summary>
        /// Not used for defined rules. Defined rules are processed once per transaction when changed interests
        /// require them to be processed.
        /// </summary>
        bool IRule.EvaluateOnNew { get { return false; } }

        /// <summary>
        /// Specifies whether this rule should be evaluated when in read only mode.
        /// </summary>
        bool IRule.EvaluateWhenReadOnly { get { return false; } }

        /// <summary>
        /// Handles the integrity checking of the section space
        /// </summary>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            // Adds a log entry when the linear definition is missing, after the base checks.
            base.CheckIntegrity(report);
            {
                if (LinearDefinition == null)
                    report.AddLog(true, this, DebugID + " : LinearDefinition is Null.");
            }
        }

        /// <summary>
        /// Lets the touch count be read or set directly, bypassing Touch.
        /// </summary>
        internal int TouchCount
        {
            get { return m_touchCount; }
            set { m_touchCount = value; }
        } 

        /// <summary>
        /// Indicates that the rule has changed by incrementing the touch count.
        /// </summary>
        internal void Touch()
        {
            // Called once per Evaluate that has a tracker.
            ++m_touchCount;
        } // Touch

        /// <summary>
        /// Returns/Sets true if reference is reversed
        /// </summary>
        internal bool IsReferenceReversed
        {
            // Direct access to the stored reverse flag. Setting it changes what Evaluate treats as
            // a flip.
            get { return m_isReferenceReversed; }
            set { m_isReferenceReversed = value; }
        } // IsReferenceReversed


        /// <summary>
        /// Default Constructor
        /// </summary>
        internal SectionSpace()
        {
        }


        /// <summary>
        /// Returns the LinearEntity2dNameSet holder.
        /// </summary>
        internal IObjectHolder LinearEntity2dNameSetHolder
        { 
            // Replacing the holder replaces the whole linear name set that naming uses.
            get { return m_linearEntity2dNameSet; }
            set { m_linearEntity2dNameSet = value; }
        }

        /// <summary>
        /// Returns the ProfileEntityNameSet holder.
        /// </summary>
        internal IObjectHolder ProfileEntityNameSetHolder
        {
            // Replacing the holder replaces the whole profile name set that naming uses.
            get { return m_profileEntityNameSet; }
            set { m_profileEntityNameSet = value; }
        }

        /// <summary>
        /// Returns the PointElementNameSet holder
        /// </summary>
        internal IObjectHolder PointEntityNameSetHolder
        {
            // Exposes the point set holder; no other member of this class reads it.
            get { return m_pointElement2dSet; }
            set { m_pointElement2dSet = value; }
        }
        /// <summary>
        /// Returns the LinearEntityHolder
        /// </summary>
        internal IObjectHolder LinearEntityHolder
        {
            // Replacing this holder changes what LinearDefinition returns and, through it, what
            // Evaluate watches.
            get { return m_linearElement; }
            set { m_linearElement = value; }
        }
        /// <summary>
        /// Returns the DtmRuleHolder
        /// </summary>
        internal IObjectHolder DtmRuleHolder
        {
            // Replacing this holder changes the drape rule that DTMRule returns and the one the
            // DTM setup methods check.
            get { return m_dtmRuleHolder; }
            set { m_dtmRuleHolder = value; }
        }
    } // SectionSpace	


} // end of Bentley.RalmeNo.GeometryModel namespace
