using System;
using System.Collections.Generic;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Geometry.ParametricCell;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Base for rules that rebuild a 2D linear entity from their inputs. Derived classes supply
    /// ConstructTarget, and this class turns its result into the target's geometry and state and
    /// logs an error when construction fails.
    /// </summary>
    public abstract class BaseLinElemHorizontalRule : BaseLinearEntity2dRule
    {
        protected internal BaseLinElemHorizontalRule() : base()
        {

        }

        #region Constructors

        /// <summary>
        /// Constructor for a new horizontal rule.
        /// The created Linear Entity is watched by default, meaning that when the input
        /// geometric entities are modified, this rule will be re-evaluated.
        /// </summary>
        public BaseLinElemHorizontalRule(CivilModel civilModel, LinearEntity2d targetLinearElement) : base(civilModel,targetLinearElement) { }

        public BaseLinElemHorizontalRule(CivilModel civilModel, LinearEntity2d targetLinearElement, bool targetIsOwned) : base(civilModel, targetLinearElement, targetIsOwned) { }

        /// <summary>
        /// This constructor is used by derived classes instantiated by the ECObjects engine for serialization purposes.
        /// When this constructor is used, you must invoke the setup methods afterwards to fully initialize the instance.
        /// </summary>
        public BaseLinElemHorizontalRule(CivilModel civilModel) : base(civilModel) { }

        #endregion

        #region Protected Methods

        /// <summary>
        /// Completes construction of this instance by providing it with its essential state. 
        /// </summary>
        /// <param name="owned">If true, the created linear entity will be owned by the instance (deleted at disposal).</param>
        protected void CreateGeometry(ILinearEntity2dFactory factory, bool owned = false)
        {
            // ConstructTarget runs first. A null result still yields a target: a zero-length
            // placeholder line marked UnDefined.
            LinearElement resultingGeometry = ConstructTarget();
            this.SetTargetEntity(CreateLinearEntity2d(resultingGeometry, factory), owned);

            // The class and space overrides are applied after the target is set, because they
            // write to TargetLinearEntity. The other CreateGeometry and UpdateGeometry follow the
            // same order.
            if (WantToOverrideGeommetryClass)
                this.TargetLinearEntity.GeometryClass = GeometryClass;

            if (null != this.OverrideGeometricSpace)
                this.TargetLinearEntity.GeometricSpace = this.OverrideGeometricSpace;
        }

        /// <summary>
        /// Creates the geomtry based on specified LinearTemplate.
        /// This function shoud be called in the constructor.
        /// </summary>
        /// <param name="templateElement">The template</param>
        protected void CreateGeometry(LinearEntity2d templateElement, bool owned)
        {
            LinearElement resultingGeometry = ConstructTarget();
            this.SetTargetEntity(CreateLinearEntity2d(resultingGeometry, templateElement), owned);

            if (WantToOverrideGeommetryClass)
                this.TargetLinearEntity.GeometryClass = GeometryClass;

            if (null != this.OverrideGeometricSpace)
                this.TargetLinearEntity.GeometricSpace = this.OverrideGeometricSpace;
        }

        /// <summary>
        /// Calls ConstructTarget() to generate new geometry and assigns the new geometry to the target.
        /// </summary>
        protected void UpdateGeometry()
        {
            LinearElement resultingGeometry = ConstructTarget();
            // No tracker is passed, so nothing is persisted here and any error status is logged
            // without one.
            this.SetTargetGeometry(null, resultingGeometry);

            if (WantToOverrideGeommetryClass)
                this.TargetLinearEntity.GeometryClass = GeometryClass;

            if (null != this.OverrideGeometricSpace)
                this.TargetLinearEntity.GeometricSpace = this.OverrideGeometricSpace;
        }

        #endregion

        #region Private methods

        private LinearEntity2d CreateLinearEntity2d(LinearElement geometry, LinearEntity2d templateElement)
        {
            if (null == templateElement)
                throw new ArgumentNullException("templateElement");

            // The new entity starts as a shallow copy of the template and then receives the
            // constructed geometry.
            LinearEntity2d newElement = templateElement.ShallowCopy();

            if (null == geometry)
            {
                // Placeholder geometry is a zero-length line at the origin, so the entity has
                // geometry even when construction returned none.
                LinearElement lineGeometry = new Line(new DPoint3d(0.0, 0.0, 0.0), new DPoint3d(0.0, 0.0, 0.0));
                newElement.AssignGeometryNoClone(lineGeometry);
                newElement.State = State.UnDefined;
            }
            else
            {
                newElement.AssignGeometryNoClone(geometry);
            }

            return newElement;
        }

        private LinearEntity2d CreateLinearEntity2d(LinearElement geometry, ILinearEntity2dFactory factory)
        {
            LinearEntity2d newElement = null;

            if (null == factory)
                throw new ArgumentNullException("factory");

            if (null == geometry)
            {
                LinearElement lineGeometry = new Line(new DPoint3d(0.0, 0.0, 0.0), new DPoint3d(0.0, 0.0, 0.0));
                newElement = factory.CreateLinearEntity2d(lineGeometry);
                newElement.State = State.UnDefined;
            }
            else
            {
                newElement = factory.CreateLinearEntity2d(geometry);
            }

            return newElement;
        }

        private void SetTargetGeometry(IObjectTracker objectSpace, LinearElement geometry)
        {
            // Look to see if any input has a state other than valid. If so, the target element is undefined
            State geomtricEntityMostUnderfinedState = State.Valid;
            // Invalid wins. One invalid input makes the whole result invalid and ends the scan,
            // while inputs in any other state leave it Valid.
            IEnumerable<GeometricEntity> geomEntities = this.GetReferencedGeometricEntities();
            foreach (GeometricEntity geom in geomEntities)
            {
                if (geom.State == State.Invalid)
                {
                    geomtricEntityMostUnderfinedState = State.Invalid;
                    break;
                }
            }

            if (geomtricEntityMostUnderfinedState ==  State.Valid)
            {
                // check for any constraint pt state
                IEnumerable<ConstrainedPointEntity2d> constrictedPts = this.GetConstrainedPoints();
                // Constraint base elements are checked only when no direct input is invalid. A
                // null list, or a point without a base element, is skipped.
                if (constrictedPts != null)
                {
                    foreach (ConstrainedPointEntity2d constPt in constrictedPts)
                    {
                        if (constPt.BaseElement != null)
                        {
                            if (constPt.BaseElement.State == State.Invalid)
                            {
                                geomtricEntityMostUnderfinedState = State.Invalid;
                                break;
                            }
                            
                        }
                    }
                }
            }
            
            // Define the geometry 
            if (null == geometry)
            {
                // if target state is invalid, don't change it
                // else if insufficent input, target is undefined
                if ((TargetLinearEntity.State != State.Invalid) && (geomtricEntityMostUnderfinedState == default(State)))
                {
                    // A target that is already Invalid keeps its state and messages in every
                    // null-geometry branch.
                    ClearErrorMessages();
                    TargetLinearEntity.State = State.UnDefined;
                }
                else if ((TargetLinearEntity.State != State.Invalid) && (geomtricEntityMostUnderfinedState == State.Invalid))
                {
                    ClearErrorMessages();
                    TargetLinearEntity.State = State.Invalid;
                }
                else if ((TargetLinearEntity.State != State.Invalid) && (geomtricEntityMostUnderfinedState == State.Valid))
                {
                    ClearErrorMessages();
                    // Null geometry with all inputs valid means construction itself failed. The
                    // error is placed at the midpoint of the current target geometry, offset 0;
                    // for a 100-long element that is distance 50.
                    LogErrorMessage(objectSpace, ErrorMessages.Invalid, TargetLinearEntity.BaseGeometry.GetPointAtDistanceOffset(TargetLinearEntity.BaseGeometry.Length / 2, 0.0).Coordinates);
                    TargetLinearEntity.State = State.Invalid;
               }
            }
            else
            {
                if (null != TargetLinearEntity)
                {
                    // Messages are cleared only when the target was not Valid, so a target
                    // returning to Valid loses its earlier errors.
                    if (TargetLinearEntity.State != State.Valid)
                        ClearErrorMessages();
                    TargetLinearEntity.State = geomtricEntityMostUnderfinedState;
                    if (geomtricEntityMostUnderfinedState != State.Invalid)
                    {
                        LinearEntity2d targetLinearEntity = TargetLinearEntity;
                        // The result geometry is assigned only when the state is not Invalid and
                        // the geometry differs from the current one. An unchanged result leaves
                        // the target geometry as it is, and an invalid state keeps the old
                        // geometry.
                        if (targetLinearEntity.BaseGeometry == null || !targetLinearEntity.BaseGeometry.Equals(geometry))
                            TargetLinearEntity.AssignGeometryNoClone(geometry);
                    }
                }
            }

            // assign the result to the target
            this.AssignCurveSetInfo();

            // Changes are persisted only when a tracker is given. AssignCurveSetInfo runs in every
            // case.
            if (null != objectSpace)
                objectSpace.PersistChanges(this);
        }

        protected override void EvaluateTarget(IObjectTracker objectSpace)
        {
            // Define geometry for and set target
            LinearElement resultGeometry = this.ConstructTarget();
            SetTargetGeometry(objectSpace, resultGeometry);
        }

        /// <summary>
        /// Clear all log messages that may have been added.
        /// </summary>
        private void ClearErrorMessages()
        {
            Array errors = Enum.GetValues(typeof(ErrorMessages));
            // Loop through the array.
            for (int i = 0; i < errors.Length; i++)
            {
                // Removes one status for each ErrorMessages value, using its numeric code as the
                // status id. LogErrorMessage adds statuses under the same ids.
                this.RemoveObjectStatus((uint)(ErrorMessages)errors.GetValue(i));
            }
        }

        private void LogErrorMessage(IObjectTracker objectSpace, ErrorMessages messageCode, DPoint3d locationPoint)
        {
            String titleString = "Model Geometry";
            String msgCategory = "Error";
            String longMessage = null;
            String shortMessage = null;

            ObjectStatusCategory.ObjectStatusCategoryType messageKind = ObjectStatusCategory.ObjectStatusCategoryType.Error;

            if (messageCode == ErrorMessages.Invalid)
            {
                messageKind = ObjectStatusCategory.ObjectStatusCategoryType.Error;
                shortMessage = GetShortErrorMessage();
                longMessage = GetLongErrorMessage();
            }

            // The status is tagged with the code as a uint so ClearErrorMessages can remove it.
            // Only ErrorMessages.Invalid gets short and long texts; other codes are logged with
            // null messages.
            this.AddGeometricObjectStatus(titleString, messageKind, (uint)messageCode, msgCategory, shortMessage, longMessage, locationPoint, this.TargetLinearEntity.GeometricSpace);
        }

        /// <summary>
        /// Derived rules may override this and GetLongErrorMessage to give rule-specific texts.
        /// </summary>
        public virtual String GetShortErrorMessage()
        {
            return StringLocalizer.Instance.GetLocalizedString("LogError_ShortMessage");
        }

        public virtual String GetLongErrorMessage()
        {
            return StringLocalizer.Instance.GetLocalizedString("LogError_LongMessage");
        }

        #endregion

        /// <summary>
        /// Returns the new geometry, or null when the inputs cannot produce one.
        /// </summary>
        protected abstract LinearElement ConstructTarget();
    }
}
