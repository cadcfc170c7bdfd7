/*
 * Holds two cooperating types for speed tables. StationPoint wraps a constrained point entity in
 * an object holder and exposes its distance along as a station, which speed sections and limits
 * read and set. SpeedTableRule ties a speed table to a plan alignment. Its public Create registers
 * the alignment as a mandatory reference and a new speed table, with speed columns added, as a
 * driven owned target, each under its own tag. The table, alignment and plan geometry are then
 * looked up through those tags, and evaluation is accepted only when its inputs and the target
 * table are present.
 */
using System;
using System.Collections.Generic;
using System.Data;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects.RuleManagement;

namespace Bentley.RalmeNo.GeometryModel
{
    internal class StationPoint : Entity, IConstrainedStationPoint, IStationPoint
    {
        protected StationPoint() { }

        internal static StationPoint Create()
        {
            return new StationPoint();
        }

        /// <summary>
        /// Accepts a null point; the station then reads 0.0.
        /// </summary>
        protected StationPoint(ConstrainedPointEntity2d stationPoint)
        {
            m_stationPoint.ObjectReference = stationPoint;
        }

        internal static StationPoint Create(ConstrainedPointEntity2d stationPoint)
        {
            return new StationPoint(stationPoint);
        }

        internal IObjectHolder ConstrainedPointHolder
        {
            get { return m_stationPoint; }
            set { m_stationPoint = value; }
        }

        ConstrainedPointEntity2d IConstrainedStationPoint.StationConstrainedPoint
        {
            get { return this.StationConstrainedPoint; }
        }

        private ConstrainedPointEntity2d StationConstrainedPoint
        {
            get { return m_stationPoint.ObjectReference as ConstrainedPointEntity2d; }
        }

        /// <summary>
        /// Reading falls back to 0.0 without a constrained point, but setting calls
        /// SetDistanceAlong on it directly, so a point must be held before a station is written.
        /// </summary>
        public double Station
            {
                get
                {
                    if (null != this.StationConstrainedPoint)
                        return this.StationConstrainedPoint.DistanceAlong;
                    else
                        return 0.0;
                }
                set
                {
                    this.StationConstrainedPoint.SetDistanceAlong(value);
                }
            }
        /// <summary>
        /// This parameter is not used in this release, but is retained in part of obj model for future  releases
        /// </summary>
        public double SubComponentParameter
            {
                get { return _subComponentParameter; }
                set { _subComponentParameter = value; }
            }
        /// <summary>
        /// This parameter is not used in this release, but is retained in part of obj model for future  releases
        /// </summary>
        public int SubComponentIndex
            {
                get { return _subComponentIndex; }
                set { _subComponentIndex = value; }
            }

        #region fields

        // Member data
        private IObjectHolder m_stationPoint = new ObjectHolder();
        private double _subComponentParameter;
        private int _subComponentIndex = -1;

        #endregion fields
    }
    /// <summary>
    /// Rule to evaluate a collection of Speed Table.
    /// </summary>
    public sealed class SpeedTableRule : BaseConstrainedPointOwnerRule
    {
        /// <summary>
        /// Tags identifying the references involved in this rule.
        /// </summary>
        private enum ReferenceTag : int
        {
            /// <summary>
            /// Tag for the reference alignment.
            /// </summary>
            Alignment = 1
        }


        /// <summary>
        /// Tags identifying the targets involved in this rule.
        /// </summary>
        private enum TargetTag : int
        {
            /// <summary>
            /// Tag for the target speed table.
            /// </summary>
            SpeedTable = 1
        }

        private SpeedTableRule()
  : base(false) { }

        internal static SpeedTableRule Create()
          {
          return new SpeedTableRule();
          }

        /// <summary>Sets the alignment for the speed table</summary>
        /// <param name="horizontalReference">The horizontal alignment.</param>
        /// <returns> The created rule </returns>
        public static SpeedTableRule Create(LinearEntity2dInPlan horizontalReference)
        {
          // Starts from an empty rule, then registers the alignment under ReferenceTag.Alignment
          // and the new table under TargetTag.SpeedTable; the SpeedTable and Alignment properties
          // later look them up by the same tags.
          var rule = Create();
          rule.AddMandatoryReferenceEntity((uint)ReferenceTag.Alignment, horizontalReference);

          SpeedTable targetSpeedTable = Bentley.RalmeNo.GeometryModel.SpeedTable.Create();
          // Speed columns are added before the table is handed to the rule as its target.
          targetSpeedTable.AddSpeedColumns();
          rule.AddDrivenOwnedTargetEntity((uint)TargetTag.SpeedTable, targetSpeedTable);

          return rule;
        }

        public SpeedTable SpeedTable
        {
            get { return GetTargetEntity<SpeedTable>((uint)TargetTag.SpeedTable); }
        }

        public LinearEntity2dInPlan Alignment
            {
            get { return GetReferenceEntity<LinearEntity2dInPlan>((UInt32)ReferenceTag.Alignment); }
            }

        /// <summary>
        /// Null when no alignment is referenced; otherwise the referenced alignment's plan
        /// geometry.
        /// </summary>
        public Bentley.RalmeNo.LinearGeometry.LinearElement Geometry
            {
            get
                {
                var alignment = this.Alignment;
                if (null != alignment)
                    return alignment.PlanGeometry;
                else
                    return null;
                }
            }

        /// <summary> See <see cref="Bentley.RalmeNo.Objects.RuleManagement.IRule.EvaluationMode"/>. </summary>
        public override EvaluationMode EvaluationMode
        {
            get
            {
                return EvaluationMode.AllEntities;
            }
        }

        /// <summary>
        /// True only for a change whose object is a LinearEntity2dInPlan in the Modified state; a
        /// null change, other object types and other actions give false.
        /// </summary>
        private bool AlignmentWasModified(ObjectChangeInfo changeInfo)
        {
          if (changeInfo != null)
          {
            if (changeInfo.CLRObject is LinearEntity2dInPlan)
            {
               if(changeInfo.Action == Bentley.EC.Persistence.ChangeSetElementState.Modified)
                return true;
            }
          }

          return false;
        }

        /// <summary>
        /// Stops at the first modified alignment it finds; an empty sequence gives false.
        /// </summary>
        private bool AlignmentWasModified(IEnumerable<ObjectChangeInfo> changeEvents)
        {
          foreach (ObjectChangeInfo item in changeEvents)
          {
            if (this.AlignmentWasModified(item))
              return true;
          }

          return false;
        }

        /// <summary>
        /// <see cref="IRule.Evaluate" />
        /// </summary>
        protected override RuleEvaluationReport Evaluate(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
        {
            try
              {
              // Accepted only when the object space, the change list and the target table are all
              // present; otherwise the report is Failed.
              if ((objectSpace != null) && (changeEvents != null) && (null != this.SpeedTable))
                {
                 return new RuleEvaluationReport(RuleProcessingStatus.Accepted);
                }

              return new RuleEvaluationReport(RuleProcessingStatus.Failed);
              }

            catch (Exception e)
              {
              // Any exception becomes a Failed report with error severity and the exception's
              // source and message, so it does not reach the caller.
              return new RuleEvaluationReport(RuleProcessingStatus.Failed,
                                              LogSeverity.Error,
                                              e.Source,
                                              e.Message);
              }
        }

        /// <summary>
        /// <see cref="IRule.CheckIntegrity" />
        /// </summary>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
        }
    }
}
