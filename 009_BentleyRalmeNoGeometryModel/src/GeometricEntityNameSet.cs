/*
 * Groups named geometric entities by kind. A shared base class links a set to one
 * GeometricComponent through a replaceable object holder, and five subclasses give typed
 * enumeration, lookup and adding for linear, surface, solid, cell and featurized entities. Each
 * subclass has a static Create that hides the one it inherits. Its factory Add overload stores
 * whatever IFeatureFactory.CreateFeature returns under the given name, instead of the element
 * passed in.
 */
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using System.Collections.Generic;
using Bentley.RalmeNo.Geometry;

namespace Bentley.RalmeNo.GeometryModel
    {
    public class GeometricEntityNameSet : NamedEntitySetReferencing
        {
        /// <summary>
        /// Starts as an empty ObjectHolder per instance, set in the base constructor that every
        /// subclass constructor runs; the internal setter may swap it for another holder or null.
        /// </summary>
        IObjectHolder m_geometricComponentHolder;

        protected GeometricEntityNameSet ()
            {
            m_geometricComponentHolder = new ObjectHolder ();
            }

        internal static GeometricEntityNameSet Create ()
            {
            return new GeometricEntityNameSet ();
            }

        internal IObjectHolder GeometricComponentHolder
            {
            get { return m_geometricComponentHolder; }
            set { m_geometricComponentHolder = value; }
            }


        /// <summary>
        /// Reads through the holder: null when the holder is null or when its ObjectReference is
        /// not a GeometricComponent, since the as cast yields null rather than throwing.
        /// </summary>
        public GeometricComponent GeometricComponent
            {
            get
                {
                if (GeometricComponentHolder != null)
                    return GeometricComponentHolder.ObjectReference as GeometricComponent;

                return null;
                }
            }
        }

    public class LinearEntityNameSet : GeometricEntityNameSet
        {
        protected LinearEntityNameSet ()
            {
            }

        internal static new LinearEntityNameSet Create ()
            {
            return new LinearEntityNameSet ();
            }


        /// <summary>
        /// Lazy iterator; foreach casts every stored item to LinearEntity, so an item of another
        /// type throws InvalidCastException while enumerating rather than being skipped.
        /// </summary>
        public IEnumerable<LinearEntity> GetEntities ()
            {
            foreach (LinearEntity le in this)
                {
                yield return le;
                }
            }
        /// <summary>
        /// Unlike GetEntities, a stored item of another type gives null here instead of an
        /// exception, because of the as cast.
        /// </summary>
        public LinearEntity Get (string name)
            {
            return base.Get (name) as LinearEntity;
            }

        internal void Add (string name, LinearEntity element)
            {
            base.Add (name, element);
            }

        /// <summary>
        /// The set keeps the factory's result, not element; the name maps to that feature object.
        /// </summary>
        internal void Add (string name, LinearEntity element, IFeatureFactory factory)
            {
            var result = factory.CreateFeature (element);
            base.Add (name, result);
            }
        }
    public class SurfaceEntityNameSet : GeometricEntityNameSet
        {
        /// <summary>
        /// Public, unlike the protected constructors of the sibling sets, so code outside the class
        /// hierarchy can create this set directly as well as through Create.
        /// </summary>
        public SurfaceEntityNameSet ()
            {
            }

        internal static new SurfaceEntityNameSet Create ()
            {
            return new SurfaceEntityNameSet ();
            }


        /// <summary>
        /// Same lazy, casting iteration as in LinearEntityNameSet, here to SurfaceEntity.
        /// </summary>
        public IEnumerable<SurfaceEntity> GetEntities ()
            {
            foreach (SurfaceEntity se in this)
                {
                yield return se;
                }
            }
        public SurfaceEntity Get (string name)
            {
            return base.Get (name) as SurfaceEntity;
            }
        internal void Add (string name, SurfaceEntity element)
            {
            base.Add (name, element);
            }
        internal void Add (string name, SurfaceEntity element, IFeatureFactory factory)
            {
            var result = factory.CreateFeature (element);
            base.Add (name, result);
            }
        }
    public class SolidEntityNameSet : GeometricEntityNameSet
        {
        protected SolidEntityNameSet ()
            {
            }

        internal static new SolidEntityNameSet Create ()
            {
            return new SolidEntityNameSet ();
            }

        /// <summary>
        /// Each pass casts items to SolidEntity; nothing runs until the caller starts iterating.
        /// </summary>
        public IEnumerable<SolidEntity> GetEntities ()
            {
            foreach (SolidEntity se in this)
                {
                yield return se;
                }
            }
        public SolidEntity Get (string name)
            {
            return base.Get (name) as SolidEntity;
            }
        internal void Add (string name, SolidEntity element)
            {
            base.Add (name, element);
            }
        internal void Add (string name, SolidEntity element, IFeatureFactory factory)
            {
            var result = factory.CreateFeature (element);
            base.Add (name, result);
            }
        }
    public class CellEntityNameSet : GeometricEntityNameSet
        {
        protected CellEntityNameSet ()
            {
            }

        internal static new CellEntityNameSet Create ()
            {
            return new CellEntityNameSet ();
            }

        public IEnumerable<CellEntity> GetEntities ()
            {
            foreach (CellEntity se in this)
                {
                yield return se;
                }
            }
        public CellEntity Get (string name)
            {
            return base.Get (name) as CellEntity;
            }
        internal void Add (string name, CellEntity element)
            {
            base.Add (name, element);
            }
        /// <summary>
        /// Stores the feature built from element, so a later Get returns null if that feature is
        /// not a CellEntity.
        /// </summary>
        internal void Add (string name, CellEntity element, IFeatureFactory factory)
            {
            var result = factory.CreateFeature (element);
            base.Add (name, result);
            }
        }

    /// <summary>
    /// Declares no constructor, so the compiler supplies a public parameterless one that still runs
    /// the base constructor and gets its own fresh holder.
    /// </summary>
    public class FeaturizedEntityNameSet : GeometricEntityNameSet
        {

        internal static new FeaturizedEntityNameSet Create ()
            {
            return new FeaturizedEntityNameSet ();
            }
        public IEnumerable<FeaturizedEntity> GetEntities ()
            {
            foreach (FeaturizedEntity fe in this)
                {
                yield return fe;
                }
            }
        public FeaturizedEntity Get (string name)
            {
            return base.Get (name) as FeaturizedEntity;
            }
        internal void Add (string name, FeaturizedEntity element)
            {
            base.Add (name, element);
            }
        internal void Add (string name, FeaturizedEntity element, IFeatureFactory factory)
            {
            var result = factory.CreateFeature (element);
            base.Add (name, result);
            }
        }
    }
