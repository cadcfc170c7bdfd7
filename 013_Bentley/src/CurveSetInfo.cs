using System.Runtime.InteropServices;

using Bentley.GeometryNET;

namespace Bentley
    {
    namespace RalmeNo
        {
        namespace LinearGeometry
            {
            /** Information about a component of a curve set.
             */
            public class CurveSetInfo
                {
                /// <summary>
                /// A fresh instance has both false; the only component of a set is both start and
                /// end.
                /// </summary>
                internal bool m_isStart;

                internal bool m_isEnd;

                /** The type of the current component.
                 */
                public ushort CurveSetComponentType;

                /** The tag in the complex.
                 */
                public string TagInComplex;

                /** Returns whether the current component is the start of the curve set. 
                 */
                public bool IsStart
                    {
                    // Marshalled as a single byte so unmanaged callers see a one-byte bool rather
                    // than a four-byte value.
                    [return: MarshalAs(UnmanagedType.U1)]
                    get
                        {
                        return m_isStart;
                        }
                    }

                /** Returns whether the current component is the end of the curve set. 
                 */
                public bool IsEnd
                    {
                    [return: MarshalAs(UnmanagedType.U1)]
                    get
                        {
                        return m_isEnd;
                        }
                    }

                /** Sets whether the current component is the end of the curve set 
                 */
                public void SetIsEnd()
                    {
                    m_isEnd = true;
                    }

                /** Sets whether the current component is the start of the curve set 
                 */
                public void SetIsStart()
                    {
                    m_isStart = true;
                    }
                }
            }
        }
    }
