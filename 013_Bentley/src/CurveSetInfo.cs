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
                /// Start and end are kept mutually exclusive by the two setters; a fresh instance
                /// has both false.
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
                    // Marking the end also clears the start flag, so one component cannot be
                    // flagged as both start and end.
                    m_isEnd = true;

                    m_isStart = false;
                    }

                /** Sets whether the current component is the start of the curve set 
                 */
                public void SetIsStart()
                    {
                    // Marking the start also clears the end flag, so the later of the two setter
                    // calls wins.
                    m_isStart = true;

                    m_isEnd = false;
                    }
                }
            }
        }
    }
