using System;
using System.Linq;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.UnitSystem;
using Bentley.ECObjects.Graph;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Formatting;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Declares DPoint3d as the provided value type. This matches ValueClrType and the
    /// IValueProvider&lt;DPoint3d&gt; implementation.
    /// </summary>
    [ValueProvider(typeof(DPoint3d))]
    public class PointEntry : Entry, IValueProvider<DPoint3d>, IValueProvider, IComparable
    {
        #region Internal functions.

        /// <summary>
        /// Register the 2D Point Eentity ECClass to the Model Schema.
        /// </summary>
        /// <param name="schema">Schema to register the 2D Point Eentity ECC class to.</param>
        internal static void Register(IECSchema schema)
        {
            var topParameterRelationship = ModelRelationshipInfoInstance.AddClass<PointEntry>(schema,
                                                                       (() => new PointEntry()));

        }

        internal PointEntry(PointEntity2d pointElement, bool owned) : base(pointElement, owned) { }

        /// <summary>
        /// Creates an entry with no referenced point. PointElement and PointElement3d stay null,
        /// and copies are null, until SetNewPointElement is called.
        /// </summary>
        internal PointEntry(bool owned) : base(null, owned) { }

        internal PointEntry(PointEntity3d pointElement, bool owned) : base(pointElement, owned) { }

        /// <summary>
        /// Default constructor.
        /// Required for ECInstanceList.
        /// </summary>
        protected PointEntry() { }

        /// <summary>
        /// Function used by reflection to create new instances of this class.
        /// </summary>
        /// <returns>New PointEntry instance.</returns>
        internal static PointEntry Create()
        {
            return new PointEntry();
        }

        #endregion

        #region Properties

        /// <summary>
        /// Handling of 2D Point Entity coordinate value.
        /// </summary>
        public virtual DPoint3d Value
        {
            get
            {
                // Value reads and writes through the 2D entity only. For an entry holding a
                // PointEntity3d, or nothing, the cast yields null and the access throws.
                return (ReferencedObject as PointEntity2d).Coordinates;
            }
            set
            {
                (ReferencedObject as PointEntity2d).Coordinates = value;
            }
        }

        /// <summary>
        /// 2D Point Element of the Point Entry.
        /// </summary>
        public PointEntity2d PointElement
        {
            get
            {
                return ReferencedObject as PointEntity2d;
            }
            private set
            {
                SetReferencedObject(value);
            }
        }

        /// <summary>
        /// 3D point Element of the PointEntry
        /// </summary>
        public PointEntity3d PointElement3d
        {
            get
            {
                // Null unless the entry was built with a PointEntity3d.
                return ReferencedObject as PointEntity3d;
            }
        }

        #endregion

        #region Public Methods

        public void AssignFrom(PointEntry fromEntry)
        {
            Assign(fromEntry);
        }

        public override Entry ShallowCopy()
        {
            return Copy(true);
        }

        public override Entry DeepCopy()
        {
            return Copy(false);
        }

        /// <summary>
        /// The target space is expected to be a TwoDSpace, because the deep copy is created through
        /// CreateInTwoDSpace.
        /// </summary>
        public override Entry DeepCopy(Entity geometricSpace)
        {
            return Copy(false, geometricSpace as GeometricSpace);
        }

        /// <summary>
        /// Create a 2D Point entry.
        /// </summary>
        public static PointEntry Create(PointEntity2d point)
        {
            return new PointEntry(point, true);
        }

        /// <summary>
        /// Function to create 2D Point Entry 
        /// </summary>
        /// <param name="space">Geometric Space</param>
        internal static PointEntry CreateInTwoDSpace(TwoDSpace space)
        {
            return CreateInTwoDSpace(space, false);
        }

        internal static PointEntry CreateInTwoDSpace(TwoDSpace space, bool inPlan)
        {
            // Points created without coordinates start at the origin.
            DPoint3d coordinates = new DPoint3d(0, 0, 0);
            return CreateInTwoDSpace(space, coordinates, inPlan);
        }

        public static PointEntry CreateInTwoDSpace(TwoDSpace space, DPoint3d coordinates)
        {
            return CreateInTwoDSpace(space, coordinates, false);
        }

        public static PointEntry CreateInTwoDSpace(TwoDSpace space, DPoint3d coordinates, bool inPlan)
        {
            IPointEntity2dFactory factory = space.GetPointEntity2dFactory();
            // The plan factory is used only when inPlan is set and the space is a PlanSpace. Any
            // other space falls back to its ordinary 2D factory.
            if (inPlan)
            {
                PlanSpace planSpace = space as PlanSpace;
                if (planSpace != null)
                {
                    factory = planSpace.GetPointEntity2dInPlanFactory();
                }
            }
            return CreatePointEntry(factory, coordinates);
        }

        /// <summary>
        /// Function to create a 3D Point entry.
        /// </summary>
        /// <param name="space">3D Space</param>
        internal static PointEntry CreateInThreeDSpace(ThreeDSpace space)
        {
            DPoint3d coordinates = new DPoint3d(0, 0, 0);
            return CreatePointEntry(space.GetPointEntity3dFactory(), coordinates);
        }

        internal static PointEntry CreateInThreeDSpace(ThreeDSpace space, DPoint3d coordinates)
        {
            return CreatePointEntry(space.GetPointEntity3dFactory(), coordinates);
        }

        /// <summary>
        /// Create a 2D Point entry.
        /// </summary>
        public static PointEntry Create(PointEntity2d pointEntity, bool owned)
        {
            return new PointEntry(pointEntity, owned);
        }

        #endregion

        #region Internal methods
        /// <summary>
        /// Internal To be used only by Parameter management code within CIF.
        /// </summary>
        internal void SetNewPointElement(PointEntity2d pointElement)
        {
            // Goes through the private setter, replacing the referenced object.
            PointElement = pointElement;
        }

        #endregion

        #region Private methods

        static PointEntry CreatePointEntry(IPointEntity2dFactory factory, DPoint3d coordinates)
        {
            // A space without a point factory yields a null entry rather than an exception, so
            // callers must check the result.
            if (factory == null)
            {
                return null;
            }

            return new PointEntry(factory.CreatePointEntity2d(coordinates), true);
        }

        static PointEntry CreatePointEntry(IPointEntity3dFactory factory, DPoint3d coordinates)
        {
            if (factory == null)
            {
                return null;
            }

            return new PointEntry(factory.CreatePointEntity3d(coordinates), true);
        }

        Entry Copy(bool preserveParameter)
        {
            // Copies are built from the 2D element only. An entry holding no PointEntity2d,
            // whether it has nothing or a 3D point, copies to null.
            if (PointElement != null)
                return Copy(preserveParameter, PointElement.GeometricSpace);

            return null;
        }

        Entry Copy(bool preserveParameter, GeometricSpace geometricSpace)
        {
            // A deep copy makes a new point with the same coordinates in the given space. A
            // shallow copy shares the same point entity and keeps the held flag.
            if (!preserveParameter)
                return CreateInTwoDSpace(geometricSpace as TwoDSpace, PointElement.Coordinates);

            return new PointEntry(PointElement, this.IsEntityHeld);
        }

        #endregion
        ///<summary>
        ///Implemented method from IComparible interface
        ///</summary>
        int IComparable.CompareTo(object obj)
        {
            PointEntry otherPt = obj as PointEntry;
            if (otherPt != null)
            {
                // Orders by X, then Y, then Z. For example, (1, 9, 0) sorts before (2, 0, 0)
                // because X decides first. Equal points give 0.
                if (Value.Equals(otherPt.Value)) { return 0; }
            
                int comps = (Value.X.CompareTo(otherPt.Value.X));
                if (comps != 0) return comps; // say < 0 then it is smallest where smaller

                comps = (Value.Y.CompareTo(otherPt.Value.Y));
                if (comps != 0) return comps;

                comps = (Value.Z.CompareTo(otherPt.Value.Z));
                return comps;

            }
            // Any object that is not a PointEntry, including null, makes this entry compare as
            // smaller.
            return -1; // say the value itself is smaller here, if other point is null
        }

        Type IValueProvider.ValueClrType
        {
            get
            {
                return typeof(DPoint3d);
            }
        }

        object IValueProvider.ValueAsObject
        {
            get
            {
                return this.Value;
            }
            set
            {
                // Setting requires a boxed DPoint3d. Any other value fails the unboxing cast.
                this.Value = (DPoint3d)value;
            }
        }
    }
}
