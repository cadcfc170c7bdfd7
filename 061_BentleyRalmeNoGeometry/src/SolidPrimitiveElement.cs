/*
 * Wraps a solid primitive as a solid element. Dispose releases the held solid, and Clone rebuilds
 * a new solid from the detail record for its primitive type. Draping, transform, volume and area
 * calls return null, zero or the zero point without reading the solid. Only CalculateRange queries
 * it.
 */
using System.Collections.Generic;
using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.Geometry
{
    public class SolidPrimitiveElement : SolidElement
    {
        private SolidPrimitive m_solid = null;
        public SolidPrimitiveElement(SolidPrimitive solid)
        {
            m_solid = solid;
        }

        protected override void Dispose(bool disposing)
        {
            // Unlike the terrain element, the base Dispose runs here only on the first call.
            if (!m_isDisposed)
            {
                if (m_solid != null)
                    m_solid.Dispose();

                base.Dispose(disposing);
            }
        }

        public SolidPrimitive Solid { get { return m_solid; } }

        public override SolidElement Clone()
        {
            if (m_solid != null)
            {
                SolidPrimitive cloneSolid = null;
                // Each case copies the solid through its type's detail record. A type not listed
                // leaves cloneSolid null, so the clone wraps a null solid.
                switch (m_solid.PrimitiveType)
                {
                    case SolidPrimitiveType.DgnBox:
                        cloneSolid = SolidPrimitive.CreateDgnBox(m_solid.TryGetDgnBoxDetail());
                        break;
                    case SolidPrimitiveType.DgnCone:
                        cloneSolid = SolidPrimitive.CreateDgnCone(m_solid.TryGetDgnConeDetail());
                        break;
                    case SolidPrimitiveType.DgnExtrusion:
                        cloneSolid = SolidPrimitive.CreateDgnExtrusion(m_solid.TryGetDgnExtrusionDetail());
                        break;
                    case SolidPrimitiveType.DgnRotationalSweep:
                        cloneSolid = SolidPrimitive.CreateDgnRotationalSweep(m_solid.TryGetDgnRotationalSweepDetail());
                        break;
                    case SolidPrimitiveType.DgnRuledSweep:
                        cloneSolid = SolidPrimitive.CreateDgnRuledSweep(m_solid.TryGetDgnRuledSweepDetail());
                        break;
                    case SolidPrimitiveType.DgnSphere:
                        cloneSolid = SolidPrimitive.CreateDgnSphere(m_solid.TryGetDgnSphereDetail());
                        break;
                    case SolidPrimitiveType.DgnTorusPipe:
                        cloneSolid = SolidPrimitive.CreateDgnTorusPipe(m_solid.TryGetDgnTorusPipeDetail());
                        break;
                }
                return new SolidPrimitiveElement(cloneSolid);
            }
            return null;
        }

        public override IEnumerable<DPoint3d> DrapePoint(DPoint3d point)
        {
            return null;
        }

        public override SolidElement Transform(DTransform3d transform)
        {
            return null;
        }

        public override double CalculateVolume()
        {
            return 0;
        }

        public override double CalculateSurfaceArea()
        {
            return 0;
        }

        public override IEnumerable<DPoint3d> DrapePointsBottom(IEnumerable<DPoint3d> points)
        {
            return null;
        }

        public override Bentley.GeometryNET.DPoint3d DrapePointTop(Bentley.GeometryNET.DPoint3d point, double tolerance)
        {
            return Bentley.GeometryNET.DPoint3d.Zero;
        }

        public override Bentley.GeometryNET.DPoint3d DrapePointBottom(Bentley.GeometryNET.DPoint3d point, double tolerance)
        {
            return Bentley.GeometryNET.DPoint3d.Zero;
        }

        public override Bentley.GeometryNET.DRange3d CalculateRange()
        {
            // The range starts as a default value and is returned unchanged if TryGetRange cannot
            // fill it.
            Bentley.GeometryNET.DRange3d range = new Bentley.GeometryNET.DRange3d();
            m_solid.TryGetRange(ref range);
            return range;
        }
    }
}
