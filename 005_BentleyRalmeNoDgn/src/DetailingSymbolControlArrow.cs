using System;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Dgn;

namespace Bentley.RalmeNo.Dgn
    {

    /// <summary>
    /// Represent a displayable control point for use by a DragManipulator.
    /// </summary>
    /// <remarks>
    /// <para>Create derived types for each type of element you wish to support in a ControlPointDragManipulatorBase.</para>
    /// </remarks>
    public partial class DetailingSymbolControlArrow : ControlPoint
        {
        /// <summary>
        /// Native arrow this wrapper stands for; the wrapper does not create it.
        /// </summary>
        unsafe Bentley.DgnPlatform.DetailingSymbolControlArrow* m_native;
        /// <summary>
        /// Lets the drag manipulator work with the arrow through the native control point base
        /// type.
        /// </summary>
        internal unsafe override Bentley.DgnPlatform.PointDragManipulator.ControlPoint* GetNativeControlPoint ()
            {
            // Treats the native arrow as a control point, so it must derive from
            // PointDragManipulator.ControlPoint.
            return (Bentley.DgnPlatform.PointDragManipulator.ControlPoint*)m_native;
            }

        private void CleanupAndDispose
            (
            )
            {
            Cleanup();
            }

        /// <summary>
        /// Gets called when the native Bentley.DgnPlatform.DetailingSymbolControlArrow  object is  destroyed.
        /// </summary>
        /// <remarks>
        /// You  should call <see cref="Bentley.DgnPlatform.DetailingSymbolControlArrow.Cleanup"/> from this method.
        /// </remarks>
        /// <param name="disposing">True if the native object is disposing as opposed to finalizing.</param>
        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected override
        void
        Dispose
            (
            System.Boolean disposing
            )
            {
            // Both paths run the same cleanup, because the native arrow must be released whether
            // disposing or finalizing.
            if (disposing)
                {
                // The finally ensures base.Dispose still runs if Cleanup throws, so the base class
                // releases its own state.
                try
                    {
                    CleanupAndDispose();
                    }
                finally
                    {
                    base.Dispose(disposing);
                    }
                }
            else
                {
                try
                    {
                    CleanupAndDispose();
                    }
                finally
                    {
                    base.Dispose(disposing);
                    }
                }
            }
        /// <summary>
        /// Returns a value indicating the type of control point.
        /// </summary>
        public enum ArrowType
            {
            /// <summary>
            /// Indicates that this arrow moves the start side boundary left/right indirectly.
            /// </summary>
            DETAILINGSYMBOLCONTROLARROWTYPE_StartSide,
            /// <summary>
            /// Indicates that this arrow moves the end side boundary left/right indirectly.
            /// </summary>
            DETAILINGSYMBOLCONTROLARROWTYPE_EndSide,
            /// <summary>
            /// Indicates that this arrow moves the front side boundary shortest distance indirectly.
            /// </summary>
            DETAILINGSYMBOLCONTROLARROWTYPE_Front,
            /// <summary>
            /// Indicates that this arrow moves the back side boundary shortest distance indirectly.
            /// </summary>
            DETAILINGSYMBOLCONTROLARROWTYPE_Back,
            /// <summary>
            /// Indicates that this arrow moves the bottom side boundary up/down indirectly.
            /// </summary>
            DETAILINGSYMBOLCONTROLARROWTYPE_Bottom,
            /// <summary>
            /// Indicates that this arrow moves the top side boundary up/down indirectly.
            /// </summary>
            DETAILINGSYMBOLCONTROLARROWTYPE_Top,
            /// <summary>
            /// Indicates that this arrow moves the left/right and up/down boundaries indirectly (opposite arrow is fixed).
            /// </summary>
            DETAILINGSYMBOLCONTROLARROWTYPE_Direction
            };

        }

    }
