// Stand-in for the host geometry library's solid primitive (Bentley.GeometryNET.SolidPrimitive): a box, cone,
// extrusion, sweep, sphere or torus pipe kept as its kind and defining detail. Its geometry (range, volume, meshing) is
// the host's solid kernel, which is not rebuilt.
using System;

namespace Bentley.GeometryNET
{
    public class SolidPrimitive : IDisposable
    {
        private readonly object m_detail;

        private SolidPrimitive(SolidPrimitiveType type, object detail)
        {
            PrimitiveType = type;
            m_detail = detail;
        }

        public SolidPrimitiveType PrimitiveType { get; }

        public static SolidPrimitive CreateDgnBox(DgnBoxDetail detail) { return Create(SolidPrimitiveType.DgnBox, detail); }
        public static SolidPrimitive CreateDgnCone(DgnConeDetail detail) { return Create(SolidPrimitiveType.DgnCone, detail); }
        public static SolidPrimitive CreateDgnExtrusion(DgnExtrusionDetail detail) { return Create(SolidPrimitiveType.DgnExtrusion, detail); }
        public static SolidPrimitive CreateDgnRotationalSweep(DgnRotationalSweepDetail detail) { return Create(SolidPrimitiveType.DgnRotationalSweep, detail); }
        public static SolidPrimitive CreateDgnRuledSweep(DgnRuledSweepDetail detail) { return Create(SolidPrimitiveType.DgnRuledSweep, detail); }
        public static SolidPrimitive CreateDgnSphere(DgnSphereDetail detail) { return Create(SolidPrimitiveType.DgnSphere, detail); }
        public static SolidPrimitive CreateDgnTorusPipe(DgnTorusPipeDetail detail) { return Create(SolidPrimitiveType.DgnTorusPipe, detail); }

        private static SolidPrimitive Create(SolidPrimitiveType type, object detail)
        {
            return detail == null ? null : new SolidPrimitive(type, detail);
        }

        public DgnBoxDetail TryGetDgnBoxDetail() { return m_detail as DgnBoxDetail; }
        public DgnConeDetail TryGetDgnConeDetail() { return m_detail as DgnConeDetail; }
        public DgnExtrusionDetail TryGetDgnExtrusionDetail() { return m_detail as DgnExtrusionDetail; }
        public DgnRotationalSweepDetail TryGetDgnRotationalSweepDetail() { return m_detail as DgnRotationalSweepDetail; }
        public DgnRuledSweepDetail TryGetDgnRuledSweepDetail() { return m_detail as DgnRuledSweepDetail; }
        public DgnSphereDetail TryGetDgnSphereDetail() { return m_detail as DgnSphereDetail; }
        public DgnTorusPipeDetail TryGetDgnTorusPipeDetail() { return m_detail as DgnTorusPipeDetail; }

        /// <summary>The range of the solid: false, as the stand-in keeps only the defining detail and not the host's solid geometry.</summary>
        public bool TryGetRange(ref DRange3d range)
        {
            return false;
        }

        public void Dispose()
        {
        }
    }
}
