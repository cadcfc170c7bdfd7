using System;
using Bentley.RalmeNo.CadSystem;
using Bentley.RalmeNo.Graphics;
using Bentley.DgnPlatformNET;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.Objects.Presentation
{
    /// <summary>
    /// Provides methods to perform custom transform manipulation
    /// </summary>
    public interface ITransformManipulator
    {
        /// <summary>
        /// Determine if a given key should be accepted by the agenda.
        /// </summary>
        /// <param name="ecTypedkey">EC key to evaluate</param>
        /// <param name="cantAcceptReason">Reason if key is not accepted</param>
        /// <param name="agenda">Agenda that is evaluating the accept</param>
        /// <returns>True if the key can be added to the agenda.</returns>
        bool AcceptObject(ObjectKey ecTypedkey, out string cantAcceptReason, IObjectAgenda agenda);

        /// <summary>
        /// If the agenda is modifiable, apply the manipulation transform to the given EC object
        /// </summary>
        /// <param name="ecTypedkey">EC key to apply transform</param>
        /// <param name="transformInfo">Manipulation transform</param>
        /// <param name="context">Transform context</param>
        /// <returns>Status indicating the result of the transform</returns>
        OnTransformStatus OnTransform(ObjectKey ecTypedkey, ITransformInfo transformInfo, IViewContext context);

        bool OnInitialize(IObjectSpace objectSpace, AgendaOperation agendaOperation, AgendaModify agendaModify);
    }

    /// <summary>
    /// Provides default implementations for all methods of ITransformManipulator
    /// </summary>
    public abstract class TransformManipulatorBase : ITransformManipulator
    {
        /// <summary>
        /// Instance of the object space performing the transform manipulation.
        /// </summary>
        private IObjectSpace m_objectSpace;

        /// <summary>
        /// Operation for the current agenda.
        /// </summary>
        private AgendaOperation m_agendaOperation;

        /// <summary>
        /// Modify flags for the current agenda.
        /// </summary>
        private AgendaModify m_agendaModify;

        #region ITransformManipulator Interface

        /// <summary>
        /// Determine if a given key should be accepted by the agenda.
        /// </summary>
        /// <param name="ecTypedkey">EC key to evaluate</param>
        /// <param name="cantAcceptReason">Reason if key is not accepted</param>
        /// <param name="agenda">Agenda that is evaluating the accept</param>
        /// <returns>True if the key can be added to the agenda.</returns>
        public abstract bool AcceptObject(ObjectKey ecTypedkey, out string cantAcceptReason, IObjectAgenda agenda);

        /// <summary>
        /// If the agenda is modifiable, apply the manipulation transform to the given EC object
        /// </summary>
        /// <param name="ecTypedkey">EC key to apply transform</param>
        /// <param name="transformInfo">Manipulation transform</param>
        /// <param name="context">Transform context</param>
        /// <returns>Status indicating the result of the transform</returns>
        public abstract OnTransformStatus OnTransform(ObjectKey ecTypedkey, ITransformInfo transformInfo, IViewContext context);
        #endregion

        /// <summary>
        /// Instance of the object space performing the transform manipulation.
        /// </summary>
        protected IObjectSpace ObjectSpace
        {
            get { return m_objectSpace; }
        }

        /// <summary>
        /// Operation for the current agenda.
        /// </summary>
        protected AgendaOperation AgendaOperation
        {
            get { return m_agendaOperation; }
        }

        /// <summary>
        /// Modify flags for the current agenda.
        /// </summary>
        protected AgendaModify AgendaModify
        {
            get { return m_agendaModify; }
        }

        /// <summary>
        /// This method sets the base class members.
        /// </summary>
        /// <param name="objectSpace">Instance of the object space performing the transform manipulation.</param>
        /// <param name="agendaOperation">Operation for the current agenda.</param>
        /// <param name="agendaModify">Modify flags for the current agenda.</param>
        /// <returns>True always.</returns>
        public virtual bool OnInitialize(IObjectSpace objectSpace, AgendaOperation agendaOperation, AgendaModify agendaModify)
        {
            // These values are only set here; before OnInitialize runs, the protected properties
            // return default values.
            m_objectSpace = objectSpace;
            m_agendaOperation = agendaOperation;
            m_agendaModify = agendaModify;

            return true;
        }

        /// <summary>
        /// This method is called when the operation or the modify flags of the agenda has changed.
        /// </summary>
        /// <param name="ecTypedkey">Key of the object being relocated.</param>
        /// <param name="agenda">Object agenda to be updated if OS operation or modify flags have changed.</param>
        /// <param name="opType">New operation type.</param>
        /// <param name="modify">New modify flags.</param>
        /// <returns>True if the operation or modify flags are acceptable by the ECM.  False otherwise.</returns>
        public virtual bool OnModifyChanged(ObjectKey ecTypedkey, IObjectAgenda agenda, AgendaOperation opType, AgendaModify modify)
        {
            // Default implementation does no checks and returns true.
            return true;
        }

        /// <summary>
        /// This method allows subclassees of the ECM to be called to determine if the
        /// object represented by the key should be transformed.
        /// </summary>
        /// <param name="ecTypedkey">Key of the object being relocated.</param>
        /// <param name="transformInfo">TransformInfo for the Object being relocated.</param>
        /// <returns>True if the object should be transformed.  False if the object transform should not occur.</returns>
        public virtual bool IsTransformGraphics(ObjectKey ecTypedkey, ITransformInfo transformInfo)
        {
            // Default implementation returns true.
            return true;
        }

        /// <summary>
        /// This method is called before each transform begins and allows subclasses of the ECM to set options and flags.
        /// </summary>
        /// <param name="ecTypedkey">Key of the object being transformed.</param>
        /// <returns>OnPreTransformStatus.PreventDefaultAction by default.</returns>
        public virtual OnPreTransformStatus OnPreTransform(ObjectKey ecTypedkey)
        {
            // By default the platform's own transform handling is suppressed, so a subclass that
            // wants it must override this.
            return OnPreTransformStatus.PreventDefaultAction;
        }

        /// <summary>
        /// This method returns the aboutCenter point of an object so that it is not recomputed on each iteration.
        /// The returned about center can be used to create transform matrices via DTransform3d methods.
        /// </summary>
        /// <param name="ecTypedkey">Key of the object being relocated.</param>
        /// <param name="pt">The transform about center point.</param>
        /// <returns>True if a custom transform point could be calculated for the object.  False otherwise.</returns>
        public virtual bool GetAboutCenterPoint(ObjectKey ecTypedkey, out DPoint3d pt)
        {
            // The point is zero when false is returned and must be ignored by callers.
            pt = new DPoint3d();
            
            // Return false to indicate that transform points should be recalculated each iteration.
            return false;
        }

        /// <summary>
        /// This method returns the aligned range of an object so that it is not recomputed on each iteration.
        /// </summary>
        /// <param name="ecTypedkey">Key of the object being relocated.</param>
        /// <param name="range">The align range of the transformed object.</param>
        /// <param name="transform">The current transform matrix being applied to the object.</param>
        /// <returns>True if a custom align range could be calculated for the object.  False otherwise.</returns>
        public virtual bool GetAlignExtents(ObjectKey ecTypedkey, out DRange3d range, DTransform3d transform)
        {
            // The range is a default value when false is returned and must not be used.
            range = new DRange3d();

            // Return false to indicate that align extents should be recalculated each iteration.
            return false;
        }
    }
}
