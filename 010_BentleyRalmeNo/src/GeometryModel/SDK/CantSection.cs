using System;
using System.Collections.Generic;
using System.Linq;

using Bentley.Cif.SDK;
using Bentley.RalmeNo.SDK;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    using unsafe NativeCantSection = Bentley.Cif.GeometryModel.SDK.Cant;
    using unsafe NativeCantSectionAdaptor = Bentley.Cif.SDK.NativeCantCollection;

    using global::Bentley.RalmeNo.LinearGeometry;
    using Bentley.RalmeNo.Dgn;
    /// <summary>
    /// Strongly typed base class for Cant Sections.
    /// </summary>
    public abstract partial class Cant : FeaturizedModelEntity
    {
        /// <summary>
        /// Reinterprets the base handle as a native cant; the getters below depend on it.
        /// </summary>
        unsafe NativeCantSection* GetNativeP()
        {
            return (NativeCantSection*)(this.m_native);
        }

        /// <summary>
        /// Constructor for internal use only.
        /// </summary>
        /// <param name="native"></param>
        internal unsafe Cant(NativeCantSection* native)
        : base((Cif.SDK.ConsensusItem*)native) 
        {
        }

        /// <summary>
        /// Initialize the cant section. You need to call this method after building cant points for calculating equilibrium cant and cant deficency at cant points.
        /// </summary>
        public unsafe void Initialize()
        {
            // Must run after the cant points are built, or equilibrium cant and deficiency at
            // those points are not computed.
            Module1.awv(this.GetNativeP());
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Gets the StationPoints along the Cant Section.
        /// </summary>
        public IEnumerable<CantStationPoint> CantStationPoints
        {
            get
            {
                // A generator is passed rather than a built list, so each enumeration gets a fresh
                // native cursor.
                return new CantStationPointCollection(_GetStationPoints);
            }
        }

        /// <summary>
        /// Compute the equilibrium constant with center to center between two tracks.
        /// This is a convenient method for DesignInputCant.
        /// </summary>
        /// <param name="centerToCenter">Center to center distance between two tracks</param>
        /// <returns>Constant to calculate equilibrium cant</returns>
        public static double ComputeEquilibriumConstant(double centerToCenter)
        {
            // Static native computation; needs no cant instance.
            return Module1.bbd(centerToCenter);
        }
        /// <summary>
        /// Gets the equilibrium constant representing the settings on active cant method.
        /// </summary>
        public unsafe double EquilibriumConstant
        {
            get
            {
                double dTmp = Module1.bbb(this.GetNativeP());
                GC.KeepAlive(this);
                GC.KeepAlive(this);
                return dTmp;
            }
        }
        /// <summary>
        /// Gets the rotation axis information representing the settings on active cant method. 
        /// Rotation axis is used to calculate cant values along the linear.
        /// </summary>
        public unsafe CantCalculator.RotateAbout RotateAbout
        {
            get
            {
                var result = new Bentley.Cif.LinearGeometry.BcCant.RotateAbout();
                CantCalculator.RotateAbout CEnumTemp;
                result = Module1.bbc(this.GetNativeP());
                GC.KeepAlive(this);
                GC.KeepAlive(this);

                // Numeric cast, so the managed rotation enum must match the native values.
                CEnumTemp = (CantCalculator.RotateAbout)result;
                return CEnumTemp;
            }
        }
        /// <summary>
        /// Gets the center to center distance which is not scaled. It is not a scaled value by calculator from the project.
        /// </summary>
        public unsafe double CenterToCenter
        {
            get
            {
                double dTmp = Module1.awz(this.GetNativeP());
                GC.KeepAlive(this);
                return dTmp;
            }
        }
        /// <summary>
        /// Gets the index for the value of speed set.
        /// </summary>
        public unsafe int DesignSpeedIndex
        {
            get
            {
                int iTmp = Module1.awy(this.GetNativeP());
                GC.KeepAlive(this);
                return iTmp;
            }
        }

        /// <summary>
        /// Gets the projected cants. The first cant in this collection is the same one as base.
        /// </summary>
        /// <value>The projected cants.</value>
        public IEnumerable<Cant> ProjectedCants
        {
            get
            {
                // Lazy as above; the first yielded cant is this base cant itself.
                return new CantCollection(_GetProjectedCants);
            }
        }

        /// <summary>
        /// Gets the start station.
        /// </summary>
        public unsafe double StartStation
        {
            get
            {
                double dTmp = Module1.bam((NativeCantSection*)m_native);
                GC.KeepAlive(this);
                return dTmp;
            }
        }
        /// <summary>
        /// Gets the stop station.
        /// </summary>
        public unsafe double StopStation
        {
            get
            {
                double dTmp = Module1.bal((NativeCantSection*)m_native);
                GC.KeepAlive(this);
                return dTmp;
            }
        }
        /// <summary>
        /// Gets the values of constant settings of active method.
        /// </summary>
        public unsafe double AppliedConstant
        {
            get
            {
                double dTmp = Module1.bap((NativeCantSection*)m_native);
                GC.KeepAlive(this);
                return dTmp;
            }
        }

        /// <summary>
        /// Gets the virtual length which represents the distance from base linear.
        /// </summary>
        public unsafe double VirtualLength
        {
            get
            {
                double dTmp = Module1.bao((NativeCantSection*)m_native);
                GC.KeepAlive(this);
                return dTmp;
            }
        }
        /// <summary>
        /// Gets the length on linear being calculated.
        /// </summary>
        public unsafe double OnLinear
        {
            get
            {
                double dTmp = Module1.ban((NativeCantSection*)m_native);
                GC.KeepAlive(this);
                return dTmp;
            }
        }
    }

    /// <summary>
    /// Wraps a native cant list so it can be walked through the cursor base.
    /// </summary>
    internal class CantAdaptor : CantCollectionBase
    {
        public unsafe CantAdaptor(NativeCantSectionAdaptor* col) : base(col)
        {
        }
    }
}

namespace Bentley.RalmeNo.SDK
{
    using unsafe NativeCollectionBase = Bentley.Cif.SDK.ObjectCollectionBase;
    using System;
    using Bentley;

    internal abstract partial class CantCollectionBase : IDisposable
    {
        private unsafe Bentley.Cif.SDK.NativeCantCollection* m_col;
        /// <summary>
        /// Rewinds the native cant cursor; skipped when no collection is attached.
        /// </summary>
        internal unsafe void Reset()
        {
            Bentley.Cif.SDK.NativeCantCollection* thisPtr = m_col;
            if (thisPtr != null)
            {
                Module1.aur((NativeCollectionBase*)thisPtr);
            }
            GC.KeepAlive(this);
        }
        /// <summary>
        /// Returns false at the end of the list or when no native list exists.
        /// </summary>
        internal unsafe bool MoveNext()
        {
            Bentley.Cif.SDK.NativeCantCollection* thisPtr = m_col;
            if (thisPtr != null)
            {
                bool resultTmp = Module1.aus((NativeCollectionBase*)thisPtr);
                GC.KeepAlive(this);
                return resultTmp;
            }
            GC.KeepAlive(this);
            return false;
        }

        /// <summary>
        /// Explicit disposal releases the native cant list; finalization does not.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                Release();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
namespace Bentley.RalmeNo.SDK
{
    using System;
    using Bentley;
    using global::Bentley.RalmeNo.GeometryModel.SDK;

    /// <summary>
    /// Enumerable over profiles built from a fixed cursor; the generator stays null, so every
    /// enumerator shares that one cursor.
    /// </summary>
    internal class ProfileCollection : IEnumerable<Profile>
    {
        public delegate ProfileCollectionBase Generator();

        private ProfileCollectionBase m_col;
        private Generator m_generator;

        public ProfileCollection(ProfileCollectionBase col)
        {
            m_generator = null;
            m_col = col;
        }

        public virtual IEnumerator<Profile> GetEnumeratorExp()
        {
            // A generator, when set, gives each enumerator its own cursor; otherwise the stored
            // cursor is reused and must be reset between passes.
            if (null != m_generator)
                return new ProfileEnumerator(m_generator());
            var enumerator = new ProfileEnumerator(m_col);
            enumerator.Reset();
            return enumerator;
        }

        IEnumerator<Profile> IEnumerable<Profile>.GetEnumerator()
        {
            return this.GetEnumeratorExp();
        }

        public virtual System.Collections.IEnumerator GetEnumerator()
        {
            return this.GetEnumeratorExp();
        }
    }
}
namespace Bentley.RalmeNo.SDK
{
    using System;
    using Bentley;
    using global::Bentley.RalmeNo.GeometryModel.SDK;

    /// <summary>
    /// Same pattern as the profile collection, built on a fixed cursor.
    /// </summary>
    internal class LinearAssociatedSpaceCollection : IEnumerable<LinearAssociatedSpace>
    {
        public delegate LinearAssociatedSpaceCollectionCursor Generator();

        private LinearAssociatedSpaceCollectionCursor m_col;
        private Generator m_generator;

        public LinearAssociatedSpaceCollection(LinearAssociatedSpaceCollectionCursor col)
        {
            m_generator = null;
            m_col = col;
        }

        public virtual IEnumerator<LinearAssociatedSpace> GetEnumeratorExp()
        {
            if (null != m_generator)
                return new LinearAssociatedSpaceEnumerator(m_generator());
            var enumerator = new LinearAssociatedSpaceEnumerator(m_col);
            enumerator.Reset();
            return enumerator;
        }

        IEnumerator<LinearAssociatedSpace> IEnumerable<LinearAssociatedSpace>.GetEnumerator()
        {
            return this.GetEnumeratorExp();
        }

        public virtual System.Collections.IEnumerator GetEnumerator()
        {
            return this.GetEnumeratorExp();
        }
    }
}
namespace Bentley.RalmeNo.SDK
{
    using System;
    using Bentley;
    using global::Bentley.RalmeNo.GeometryModel.SDK;

    /// <summary>
    /// Built only from a generator, so each enumeration starts on a new native cursor.
    /// </summary>
    internal class CantCollection : IEnumerable<Cant>
    {
        public delegate CantCollectionBase Generator();

        private CantCollectionBase m_col;
        private Generator m_generator;

        public CantCollection(Generator generator)
        {
            m_col = null;
            m_generator = generator;
        }

        public virtual IEnumerator<Cant> GetEnumeratorExp()
        {
            // m_col is null here, so the generator branch is always taken for this constructor.
            if (null != m_generator)
                return new CantEnumerator(m_generator());
            var enumerator = new CantEnumerator(m_col);
            enumerator.Reset();
            return enumerator;
        }

        IEnumerator<Cant> IEnumerable<Cant>.GetEnumerator()
        {
            return this.GetEnumeratorExp();
        }

        public virtual System.Collections.IEnumerator GetEnumerator()
        {
            return this.GetEnumeratorExp();
        }
    }
}
namespace Bentley.RalmeNo.SDK
{
    using System;
    using Bentley;
    using global::Bentley.RalmeNo.GeometryModel.SDK;

    /// <summary>
    /// Built on a fixed wrapper; repeated enumerations share its cursor position.
    /// </summary>
    internal class SuperElevationSectionCollection : IEnumerable<SuperElevationSection>
    {
        public delegate SuperElevationSectionCollectionWrapper Generator();

        private SuperElevationSectionCollectionWrapper m_col;
        private Generator m_generator;

        public SuperElevationSectionCollection(SuperElevationSectionCollectionWrapper col)
        {
            m_generator = null;
            m_col = col;
        }

        public virtual IEnumerator<SuperElevationSection> GetEnumeratorExp()
        {
            if (null != m_generator)
                return new SuperElevationSectionEnumerator(m_generator());
            var enumerator = new SuperElevationSectionEnumerator(m_col);
            enumerator.Reset();
            return enumerator;
        }

        IEnumerator<SuperElevationSection> IEnumerable<SuperElevationSection>.GetEnumerator()
        {
            return this.GetEnumeratorExp();
        }

        public virtual System.Collections.IEnumerator GetEnumerator()
        {
            return this.GetEnumeratorExp();
        }
    }
}
