/*
 * Wraps native water-analysis results for managed callers. Each item holds a raw native pointer
 * and reads its values through NativeMethods on every property access, so nothing is cached on the
 * managed side. Points report a type, streams and ponds inherit a geometry getter, and ponds add
 * fullness and depth. The As… overrides return the object itself, so a caller walking a
 * WaterAnalysisResult can pick out a subtype without a cast.
 */
using System;
using System.Collections.Generic;

namespace Bentley.TerrainModelNET
{
    public class WaterAnalysisResultPoint : WaterAnalysisResultItem
    {
        private unsafe TerrainModel.WaterAnalysisResultPoint* m_point;

        public override WaterAnalysisResultPoint AsPoint()
        {
            return this;
        }

        public enum PointType
        {
            Start,
            Low,
            Exit
        };

        public unsafe PointType Type
        {
            get
            {
                // The native value is cast straight to PointType, which numbers Start 0, Low 1 and
                // Exit 2, so a native 1 reads as Low.
                var result = (PointType)NativeMethods.GetWaterAnalysisPointType(m_point);
                // Keeps this wrapper reachable until the native call has returned, so it cannot be
                // collected while m_point is still in use.
                GC.KeepAlive(this);

                return result;
            }
        }
    }

    public class WaterAnalysisResultGeometry : WaterAnalysisResultItem
    {
        private unsafe TerrainModel.WaterAnalysisResultGeometry* m_geom;

        public unsafe GeometryNET.CurveVector Geometry
        {
            get
            {
                var nativeCurve = NativeMethods.GetWaterAnalysisGeometry(m_geom);
                GC.KeepAlive(this);
                var result = GeometryNET.CurveVector.CreateFromNative((IntPtr)nativeCurve);

                return result;
            }
        }
    }

    public class WaterAnalysisResultStream : WaterAnalysisResultGeometry
    {
        private unsafe TerrainModel.WaterAnalysisResultStream* m_stream;

        public override WaterAnalysisResultStream AsStream()
        {
            return this;
        }
    };

    public class WaterAnalysisResultPond : WaterAnalysisResultGeometry
    {
        private unsafe TerrainModel.WaterAnalysisResultPond* m_pond;

        public override WaterAnalysisResultPond AsPond()
        {
            return this;
        }

        public unsafe bool IsFull
        {
            get
            {
                bool result = NativeMethods.GetWaterAnalysisPondIsFull(m_pond);
                GC.KeepAlive(this);

                return result;
            }
        }

        public unsafe double Depth
        {
            get
            {
                double result = NativeMethods.GetWaterAnalysisPondDepth(m_pond);
                GC.KeepAlive(this);

                return result;
            }
        }
    }

    public class WaterAnalysisResult : System.Collections.Generic.IEnumerable<WaterAnalysisResultItem>
    {
        private List<WaterAnalysisResultItem> m_items;

        /// <summary>
        /// Both generic and non-generic enumeration walk m_items in list order, but the non-generic
        /// path goes through this virtual method so a subclass can override that path alone.
        /// </summary>
        protected virtual System.Collections.IEnumerator GetEnumerator2()
        {
            return m_items.GetEnumerator();
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {

            return GetEnumerator2();
        }

        public IEnumerator<WaterAnalysisResultItem> GetEnumerator()
        {
            return m_items.GetEnumerator();
        }


    }
}
