using System;
using System.Collections.Generic;
using Bentley.DgnPlatformNET;
using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    // The members of the SDK's entities that the add-ins read and the given halves lack: names, feature names, an
    // alignment's geometry, stationing and model, a stationing's equations, a geometric model's surfaces and points, a surface's terrain. Each
    // reads the native item (the natives are declared without bodies in Module1.EntityGetters.cs).
    public abstract partial class NamedModelEntity
    {
        /// <summary>The entity's name.</summary>
        public unsafe string Name
        {
            get
            {
                string r = Module1.NamedModelEntity_GetName(m_native);
                GC.KeepAlive(this);
                return r;
            }
        }
    }

    public abstract partial class FeaturizedModelEntity
    {
        /// <summary>The name of the entity's feature definition (its path, e.g. Alignment\Centerline).</summary>
        public unsafe string FeatureName
        {
            get
            {
                string r = Module1.FeaturizedModelEntity_GetFeatureName((Cif.GeometryModel.SDK.FeaturizedConsensusItem*)m_native);
                GC.KeepAlive(this);
                return r;
            }
        }
    }

    public abstract partial class StationEquation
    {
        /// <summary>The equation's name.</summary>
        public unsafe string Name
        {
            get
            {
                string r = Module1.StationEquation_GetName((Cif.GeometryModel.SDK.StationEquation*)m_native);
                GC.KeepAlive(this);
                return r;
            }
        }
    }

    public abstract partial class Alignment
    {
        /// <summary>The alignment's horizontal geometry, or null when it has none.</summary>
        public unsafe LinearElement LinearGeometry
        {
            get
            {
                global::Bentley.Cif.LinearGeometry.IBcLinearEl* element = Module1.Alignment_GetLinearGeometry(GetNativeP());
                LinearElement r = element == null ? null : ManagedFactory.GetInstance().Make(element);
                GC.KeepAlive(this);
                return r;
            }
        }

        /// <summary>The horizontal geometry of the alignment this one is based on (its own when it is no interval).</summary>
        public unsafe LinearElement BaseLinearGeometry
        {
            get
            {
                global::Bentley.Cif.LinearGeometry.IBcLinearEl* element = Module1.Alignment_GetBaseLinearGeometry(GetNativeP());
                LinearElement r = element == null ? null : ManagedFactory.GetInstance().Make(element);
                GC.KeepAlive(this);
                return r;
            }
        }

        /// <summary>The alignment's stationing, or null when it has none.</summary>
        public unsafe Stationing Stationing
        {
            get
            {
                Cif.GeometryModel.SDK.Stationing* stationing = Module1.Alignment_GetStationing(GetNativeP());
                Stationing r = stationing == null ? null : new StationingRO(stationing);
                GC.KeepAlive(this);
                return r;
            }
        }

        /// <summary>The model the alignment's element is in.</summary>
        public DgnModel DgnModel
        {
            get
            {
                Bentley.DgnPlatformNET.Elements.Element element = Element;
                return null == element ? null : element.DgnModel;
            }
        }
    }

    public abstract partial class Stationing
    {
        /// <summary>The stationing's station equations, in order along the alignment.</summary>
        public unsafe IEnumerable<StationEquation> StationEquations
        {
            get
            {
                Bentley.RalmeNo.SDK.StationEquationCollection r = new Bentley.RalmeNo.SDK.StationEquationCollection(
                    new StationEquationAdaptor(Module1.Stationing_GetStationEquations((Cif.GeometryModel.SDK.Stationing*)m_native)));
                GC.KeepAlive(this);
                return r;
            }
        }
    }

    public abstract partial class GeometricModel
    {
        /// <summary>The model's terrain surfaces.</summary>
        public unsafe IEnumerable<TerrainSurface> TerrainSurfaces
        {
            get
            {
                Bentley.RalmeNo.SDK.TerrainSurfaceEnumerable r = new Bentley.RalmeNo.SDK.TerrainSurfaceEnumerable(new TerrainSurfaceAdaptor(Module1.GeometricModel_GetTerrainSurfaces(GetNativeP())));
                GC.KeepAlive(this);
                return r;
            }
        }

        /// <summary>The model's plan points.</summary>
        public unsafe IEnumerable<PointEntity2d> PointEntities2d
        {
            get
            {
                Bentley.RalmeNo.SDK.PointEntity2dEnumerable r = new Bentley.RalmeNo.SDK.PointEntity2dEnumerable(new PointEntity2dAdaptor(Module1.GeometricModel_GetPointEntities2d(GetNativeP())));
                GC.KeepAlive(this);
                return r;
            }
        }

        /// <summary>The model's alignment of that name, or null when it has none.</summary>
        public Alignment GetAlignmentByName(string name)
        {
            foreach (Alignment alignment in Alignments)
                if (alignment.Name == name)
                    return alignment;
            return null;
        }
    }

    public abstract partial class TerrainSurface
    {
        /// <summary>The surface's terrain model, or null when it has none.</summary>
        public unsafe Bentley.TerrainModelNET.DTM DTM
        {
            get
            {
                IntPtr handle = Module1.TerrainSurface_GetDTMHandle((Cif.GeometryModel.SDK.TerrainSurface*)m_native);
                Bentley.TerrainModelNET.DTM r = handle == IntPtr.Zero ? null : Bentley.TerrainModelNET.DTM.FromHandle(handle);
                GC.KeepAlive(this);
                return r;
            }
        }
    }
}
