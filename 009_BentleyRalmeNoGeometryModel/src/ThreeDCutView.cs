/*
 * Entity pairing a GeometricSpace reference with a proxy that supplies clip settings for a cut
 * view. The GeometricSpace constructor installs a NewThreeDCutViewProxy over a default
 * ClipInformation. The parameterless form leaves both unset until ProfileSpaceHolder and
 * AssignThreeDCutViewProxy are filled. ClipInformation holds start/end and bottom/top bounds, a
 * clip flag for each side, and an offset.
 */
using System;
using Bentley.EC.Persistence;
using Bentley.GeometryNET;

using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// Provides the clip definition for some ThreeDCutView.
    /// </summary>
    public class ThreeDCutView : Entity
        {
        /// <summary>
        /// Null after the internal parameterless constructor; GetClipInformation needs it assigned.
        /// </summary>
        private IThreeDCutViewProxy m_ThreeDCutViewProxy = null;

        internal ThreeDCutView ()
            {
            }

        protected ThreeDCutView (GeometricSpace geomSpace)
            {
            // m_profileSpace is declared further down, but its initializer runs before this body,
            // so the holder already exists here.
            m_profileSpace.ObjectReference = geomSpace;
            m_ThreeDCutViewProxy = new NewThreeDCutViewProxy (new ClipInformation ());
            }

        /// <summary>
        /// Create a new instance.
        /// </summary>
        /// <returns>A new ThreeDCutView</returns>
        public static ThreeDCutView Create ()
            {
            ThreeDCutView newInstance = new ThreeDCutView ();

            return newInstance;
            }

        /// <summary>
        /// Create a new instance.
        /// </summary>
        /// <param name="geomSpace"></param>
        /// <returns>A new ThreeDCutView</returns>
        public static ThreeDCutView Create (GeometricSpace geomSpace)
            {
            ThreeDCutView newInstance = new ThreeDCutView (geomSpace);

            return newInstance;
            }

        /// <summary>
        /// Getter for GeometricSpace holder
        /// </summary>
        public GeometricSpace ProfileSpace
            {
            get { return ((GeometricSpace) m_profileSpace.ObjectReference); }
            }

        private IObjectHolder m_profileSpace = new ObjectHolder ();
        internal IObjectHolder ProfileSpaceHolder
            {
            get
                {
                return m_profileSpace;
                }
            set
                {
                m_profileSpace = value;
                }
            }

        internal void AssignThreeDCutViewProxy (IThreeDCutViewProxy proxy)
            {
            m_ThreeDCutViewProxy = proxy;
            }

        internal IThreeDCutViewProxy Proxy
            {
            get { return m_ThreeDCutViewProxy; }
            }

        public ClipInformation GetClipInformation()
            {
            // Returns whatever the proxy returns; the built-in proxy hands back its own instance,
            // so edits to the result change this view's clip.
            return Proxy.GetClipInformation();
            }

        internal class NewThreeDCutViewProxy : IThreeDCutViewProxy
            {
            private ClipInformation m_clipInfo;
            public NewThreeDCutViewProxy (ClipInformation clipInfo)
                {
                m_clipInfo = clipInfo;
                }

            public ClipInformation GetClipInformation()
                {
                return (m_clipInfo);
                }
            }

        public class ClipInformation
            {
            public bool ClipStart
                { get; set; }

            public bool ClipEnd
                { get; set; }

            public bool ClipBottom
                { get; set; }

            public bool ClipTop
                { get; set; }

            public double Start
                { get; set; }

            public double End
                { get; set; }

            public double Bottom
                { get; set; }

            public double Top
                { get; set; }

            public double Offset
                { get; set; }

            /// <summary>
            /// Defaults: both ranges 0 to 100, offset 0, no clipping on any side.
            /// </summary>
            public ClipInformation ()
                {
                Start = 0.0;
                End = 100.0;
                Bottom = 0.0;
                Top = 100.0;
                Offset = 0.0;

                ClipStart = false;
                ClipEnd = false;
                ClipBottom = false;
                ClipTop = false;
                }

            /// <summary>
            /// Copies all nine values, so the instance can be updated in place without replacing
            /// the reference held by a proxy.
            /// </summary>
            public void SetFrom(ClipInformation set)
                {
                Start = set.Start;
                End = set.End;
                Bottom = set.Bottom;
                Top = set.Top;
                Offset = set.Offset;

                ClipStart = set.ClipStart;
                ClipEnd = set.ClipEnd;
                ClipBottom = set.ClipBottom;
                ClipTop = set.ClipTop;
                }

            /// <summary>
            /// Is test same as this.
            /// </summary>
            /// <param name="test">Comparison object</param>
            /// <returns>Same or not.</returns>
            public bool IsEquals (ClipInformation test)
                {
                // Compares the doubles exactly, so values that differ by any rounding count as
                // different.
                return this.Start == test.Start
                    && this.End == test.End
                    && this.Bottom == test.Bottom
                    && this.Top == test.Top
                    && this.Offset == test.Offset
                    && this.ClipStart == test.ClipStart
                    && this.ClipEnd == test.ClipEnd
                    && this.ClipBottom == test.ClipBottom
                    && this.ClipTop == test.ClipTop;
                }

            /// <summary>
            /// Puts each pair in ascending order, e.g. Start 80 and End 20 become 20 and 80; equal
            /// bounds, Offset and the flags are left as they are.
            /// </summary>
            public void ValidateRange()
                { 
                if (this.Start > this.End)
                    {
                    double save = this.Start;
                    this.Start = this.End;
                    this.End = save;
                    } 

                if (this.Bottom > this.Top)
                    {
                    double save = this.Bottom;
                    this.Bottom = this.Top;
                    this.Top = save;
                    } 
                }                           
            }

        /// <summary>
        /// Source of clip settings; AssignThreeDCutViewProxy can replace the default
        /// NewThreeDCutViewProxy with another implementation.
        /// </summary>
        public interface IThreeDCutViewProxy
            {
            ClipInformation GetClipInformation ();
            }
        }
    }
