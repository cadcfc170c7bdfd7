/*
 * Links a terrain model (DTMEntity) to an entity that supplies its features, and holds the
 * triangulation settings and status messages that go with that link. TargetDTMEntity resolves the
 * target from a holder when the holder has a reference, and otherwise from a direct field. The
 * constructors, CreateTargetDTM and SetTargetDTMEntitity fill that field and register the source
 * on the target with AddSource. Triangulation parameters are copied from the target's DTM when a
 * target is supplied, and SetTriangulationParameters pushes them back to it. Status messages go
 * into the civil model's error, warning or information category and are also kept in a local list,
 * keyed by a numeric tag, so they can later be removed by tag.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Collections;

using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Objects.RuleManagement;

using Bentley.TerrainModelNET;
using Bentley.RalmeNo.TerrainModel.ImportExport;

using Bentley.GeometryNET;
using Bentley.RalmeNo.Geometry;
using Bentley.Civil.RoadwayDesigner.Interface;

namespace Bentley.RalmeNo.GeometryModel
    {
    public abstract class DTMEntitySource : Bentley.RalmeNo.Model.Entity, IDTMSource
        {
        #region Private Members
        private long                    m_userTag;
        /// <summary>
        /// Holder for the civil model passed to the constructors; the CivilModel property below
        /// does not read it and instead derives the model from the target entity.
        /// </summary>
        private IObjectHolder           m_civilModelHolder = new ObjectHolder();
        /// <summary>
        /// Untyped list of the status messages this source created or added, each stamped with an
        /// ErrorID tag that RemoveObjectStatus matches on.
        /// </summary>
        private IList                   m_objectStatusList = new ArrayList();
        /// <summary>
        /// When this holder has a non-null reference, it takes precedence over m_targetDTMEntity in
        /// TargetDTMEntity.
        /// </summary>
        private IObjectHolder           m_targetDTMEntityHolder = new ObjectHolder ();
        private DTMEntity               m_targetDTMEntity;
        /// <summary>
        /// These defaults stay in effect when the source is built without a target; the constructor
        /// that takes a target overwrites all four with values read from its DTM.
        /// </summary>
        private double                  m_pointTolerance = 0.0001;
        private double                  m_lineTolerance = 0.0001;
        private OptionEntry<DTMEdgeOption> m_edgeOption = new OptionEntry<DTMEdgeOption> (DTMEntityByElementsRuleParams.DefaultParameters.EdgeTrimmingOption.Value);
        private double                  m_maxSideLength = DTMEntityByElementsRuleParams.DefaultParameters.MaxSide.Value;
        private ProgressController      m_progressController;
        List<DPoint3d>                  m_hullPoints = new List<DPoint3d>();
        #endregion Private Members

        #region Abstract Members
        public abstract bool UpdateTarget (IObjectSpace objectSpace);

        public abstract void Delete (IObjectSpace objectSpace);

        public abstract DTMFeatureUserTagRange UserTagRange
            {
            get;
            }

        public abstract string IconName
            {
            get;
            }

        public abstract string SourceName
            {
            get;
            }
        #endregion Abstract Members

        #region Constructor
        internal DTMEntitySource ()
            {
            }

        /// <summary>
        /// Registers this source with the target before storing it, then adopts the target DTM's
        /// point and line tolerances, edge option and maximum side, so the source starts with the
        /// settings the DTM already has.
        /// </summary>
        internal DTMEntitySource(CivilModel civModel, DTMEntity targetDTMEntity, ProgressController progressController)
            {
            m_civilModelHolder.ObjectReference = civModel;
            
            targetDTMEntity.AddSource (this);
            
            m_targetDTMEntity = targetDTMEntity;
            m_progressController = progressController;

            DTM tmpDTM = targetDTMEntity.DTM;
            double tmpPTol;
            double tmpLTol;
            DTMEdgeOption tmpEdgeOption;
            double tmpMaxSide;
            tmpDTM.GetTriangulationParameters (out tmpPTol, out tmpLTol, out tmpEdgeOption, out tmpMaxSide);
            
            m_pointTolerance = tmpPTol;
            m_lineTolerance = tmpLTol;
            m_edgeOption.Value = tmpEdgeOption;
            m_maxSideLength = tmpMaxSide;
            }

        /// <summary>
        /// Leaves the target unset and the triangulation fields at their defaults; members that
        /// dereference TargetDTMEntity, such as CheckDTM, SaveDTM and RestoreDTM, need a target
        /// attached first.
        /// </summary>
        internal DTMEntitySource (CivilModel civModel, ProgressController progressController)
            {
            m_civilModelHolder.ObjectReference = civModel;
            m_progressController = progressController;
            }

        internal DTMEntitySource (CivilModel civModel, IDTMEntityFactory factory, ProgressController progressController)
            : this (civModel, progressController)
            {
            CreateTargetDTM (factory);
            }

        /// <summary>
        /// Wraps a new, empty DTM in an entity made by the factory and registers this source on it;
        /// no parameters are read back from that DTM, so the source keeps its current settings.
        /// </summary>
        public void CreateTargetDTM (IDTMEntityFactory factory)
            {
            DTM dtm = new DTM ();
            DTMEntity dtmEnt = factory.CreateDTMEntity (dtm);
            dtmEnt.AddSource (this);
            m_targetDTMEntity = dtmEnt;
            }
        #endregion Constructor
        #region IDTMSourceOld Properties

        internal IObjectHolder CivilModelHolder
            {
            get { return m_civilModelHolder; }
            set { m_civilModelHolder = value; }
            }

        public CivilModel CivilModel
            {
            get
                {
                // Each link of the chain (target, geometric space, geometric model) is checked, so
                // a source whose target is not yet placed in a geometric model gets null instead
                // of an exception, and the status-message methods then create nothing.
                if ((TargetDTMEntity != null ) && ( TargetDTMEntity.GeometricSpace != null) && ( TargetDTMEntity.GeometricSpace.GeometricModel != null))
                    {
                    return TargetDTMEntity.GeometricSpace.GeometricModel.CivilModel;
                    }
                return null;
                }
            }


        /// <summary>
        /// Both an unsuccessful result and an exception from Triangulate count as failure. Only an
        /// exception supplies a reason, so a plain failed result yields the localized failure text
        /// followed by " - " and nothing else. The error is filed under tag 400 with the target's
        /// name, or with a generic name when there is no target.
        /// </summary>
        protected void TriangulateDTM (DTM dtm)
            {
            bool successTriangulation = false;
            String triangulationFailureReason = "";
            try
                {
                successTriangulation = dtm.Triangulate ().Success;
                }
            catch (Exception e)
                {
                triangulationFailureReason = e.Message;
                }

            if (!successTriangulation)
                {
                if (TargetDTMEntity != null)
                    AddObjectStatusMessage ("DTM", ObjectStatusCategory.ObjectStatusCategoryType.Error, 400u, TargetDTMEntity.Name, StringLocalizer.Instance.GetLocalizedString ("TriangulationFailed"), StringLocalizer.Instance.GetLocalizedString ("TriangulationFailed") + " - " + triangulationFailureReason);
                else
                    AddObjectStatusMessage ("DTM", ObjectStatusCategory.ObjectStatusCategoryType.Error, 400u, "Terrain Element", StringLocalizer.Instance.GetLocalizedString("TriangulationFailed"), StringLocalizer.Instance.GetLocalizedString("TriangulationFailed") + " - " + triangulationFailureReason);
                }
            }

        public void SetProgressController(ProgressController controller)
            {
            m_progressController = controller;
            }


        public ProgressController ProgressController => m_progressController;

        /// <summary>
        /// A non-null holder reference wins even if it is not a DTMEntity; the cast then yields
        /// null and the direct field is not consulted.
        /// </summary>
        public DTMEntity TargetDTMEntity => (m_targetDTMEntityHolder.ObjectReference != null ? m_targetDTMEntityHolder.ObjectReference as DTMEntity : m_targetDTMEntity);

        // Can be used to change the association of the source with a Target DTM Entity
        // It will also make sure that the correct association with the Entity and source
        // with display element is maintained.
        public void SetTargetDTMEntitity(DTMEntity entity, bool updateTriangulationParameters)
            { 
            // If a different target is passed, the new one is registered and stored, and the
            // holder is cleared; otherwise the holder's non-null reference would keep overriding
            // the new field in TargetDTMEntity. If the current target is passed again, it is not
            // registered a second time.
            if(TargetDTMEntity != null)
                {
                // Change the target DTMEntiy
                if(TargetDTMEntity != entity)
                { 
                entity.AddSource(this);
                m_targetDTMEntity = entity; 
                m_targetDTMEntityHolder.ObjectReference = null;
                }
            }
            else
            {
                // No resolved target yet, so the new entity is registered and stored in the direct
                // field.
                entity.AddSource(this);
                m_targetDTMEntity = entity;
            }
 
            // With true, the new target DTM's parameters replace the source's, as in the
            // target-taking constructor. With false, the source keeps its own settings even if
            // they differ from the new DTM.
            if(updateTriangulationParameters)
            {
                DTM tmpDTM = entity.DTM;
                double tmpPTol;
                double tmpLTol;
                DTMEdgeOption tmpEdgeOption;
                double tmpMaxSide;
                tmpDTM.GetTriangulationParameters(out tmpPTol, out tmpLTol, out tmpEdgeOption, out tmpMaxSide);

                m_pointTolerance = tmpPTol;
                m_lineTolerance = tmpLTol;
                m_edgeOption.Value = tmpEdgeOption;
                m_maxSideLength = tmpMaxSide;
                }
            }//end set targetDTMEntity



        /// <summary>
        /// Replacing the holder with one that has a reference redirects TargetDTMEntity to that
        /// reference.
        /// </summary>
        internal IObjectHolder TargetDTMEntityHolder
            {
            get { return m_targetDTMEntityHolder; }
            set { m_targetDTMEntityHolder = value; }
            }

        public virtual bool Updateable => true;

        /// <summary>
        /// The base returns a fresh empty list on each call; derived sources can override it to
        /// report their features.
        /// </summary>
        public virtual IEnumerable<DTMExportFeatureInfo> GetFeatureInfo()
            {
            //return an empty list
            return new List<DTMExportFeatureInfo>();
            }//end GetFeatureInfo

        #endregion IDTMSourceOld Properties

        public long UserTag
            {
            get
                {
                return m_userTag;
                }
            set
                {
                m_userTag = value;
                }
            }

        #region Object Status
        /// <summary>
        /// Walks backwards so removal during the loop would not skip entries. Entries are marked
        /// for deletion in the object space and removed from the local list. The source itself is
        /// persisted once, and only if something matched.
        /// </summary>
        internal void RemoveObjectStatus (uint errorTag, IObjectTracker objectSpace)
            {
            bool anyRemoved = false;
            for (int i = m_objectStatusList.Count - 1; i >= 0; --i)
                {
                ObjectStatus pObj = m_objectStatusList[i] as ObjectStatus;
                if (pObj == null)
                    continue;
                // Matching uses the ErrorID stamped when the status was added, so all entries that
                // share a tag go together, e.g. every tag-400 triangulation failure recorded by
                // TriangulateDTM.
                if (pObj.ErrorID == errorTag)
                    {
                    objectSpace.MarkForDeletion (pObj);
                    objectSpace.PersistChanges (pObj);
                    m_objectStatusList.RemoveAt (i);

                    anyRemoved = true;
                    }
                }
            if (anyRemoved && objectSpace != null)
                {
                objectSpace.PersistChanges (this);
                }
            }//end RemoveObjectStatus (uint errorTag)

        /// <summary>
        /// Stamps the tag onto the status, overwriting any ErrorID it had, and keeps it locally.
        /// Unlike AddObjectStatusMessage, it does not place the status in a civil model category. A
        /// null status is ignored.
        /// </summary>
        internal void AddObjectStatus (uint errorTag, ObjectStatus objectStatus)
            {
            if (objectStatus == null)
                {
                return;
                }

            objectStatus.ErrorID = errorTag;
            m_objectStatusList.Add (objectStatus);
            }//end AddObjectStatus (uint errorTag, ObjectStatus objectStatus)

        //For errors in elements not geometry
        internal ObjectStatus AddObjectStatusMessage (string applicationId, ObjectStatusCategory.ObjectStatusCategoryType errorType, uint errorTag, string objectName, string shortMessage, string longMessage)
            {
            // Without a civil model (see the CivilModel property), nothing is created and null is
            // returned, so callers must allow for a null result.
            if (CivilModel != null)
                {
                ObjectStatusCategory statusCategory = null;
                switch (errorType)
                    {
                    case ObjectStatusCategory.ObjectStatusCategoryType.Error:
                        statusCategory = CivilModel.ErrorsCategory;
                        break;
                    case ObjectStatusCategory.ObjectStatusCategoryType.Information:
                        statusCategory = CivilModel.InformationCategory;
                        break;
                    case ObjectStatusCategory.ObjectStatusCategoryType.Warning:
                        statusCategory = CivilModel.WarningsCategory;
                        break;
                    }

                // Reached for an enum value outside the three handled cases, or when the civil
                // model's matching category is null.
                if (statusCategory == null)
                    {
                    throw new Exception ("Unknown  ObjectStatusCategory type.");
                    }
                ObjectStatus objectStatus;
                // The category creates and holds the status; this source keeps a second reference
                // tagged with errorTag so that RemoveObjectStatus can find it later.
                objectStatus = statusCategory.AddObjectStatus(applicationId, objectName, shortMessage, longMessage);
                objectStatus.ErrorID = errorTag;
                m_objectStatusList.Add(objectStatus);

                return objectStatus;
                }//end if m_civil Model
            return null;
            }//end AddObjectStatusMessage (string errorType,



        //For error alerts that have no location in the drawing.
        internal ObjectStatus GetObjectStatus (uint tag)
            {
            return null;
            }


        /// <summary>
        /// Used by DTMEntityRule derived classes to add error messages regarding
        /// the execution of the rule.
        /// </summary>
        /// <param name="applicationId"></param>
        /// <param name="errorType"></param>
        /// <param name="errorTag"></param>
        /// <param name="objectName"></param>
        /// <param name="shortMessage"></param>
        /// <param name="longMessage"></param>
        /// <param name="spriteLocation"></param>
        /// <param name="geometricSpace"></param>
        /// <returns></returns>
        internal ObjectStatus AddGeometricObjectStatusMessage (string applicationId, ObjectStatusCategory.ObjectStatusCategoryType errorType, uint errorTag, string objectName, string shortMessage, string longMessage, DPoint3d spriteLocation, GeometricSpace geometricSpace
                         )
            {

            // Picks the category the same way as AddObjectStatusMessage, but builds a
            // GeometricObjectStatus directly, carrying the sprite location and geometric space
            // along with the texts.
            if (CivilModel != null )
                {
                ObjectStatusCategory statusCategory = null;
                switch (errorType)
                    {
                    case ObjectStatusCategory.ObjectStatusCategoryType.Error:
                        statusCategory = CivilModel.ErrorsCategory;
                        break;
                    case ObjectStatusCategory.ObjectStatusCategoryType.Information:
                        statusCategory = CivilModel.InformationCategory;
                        break;
                    case ObjectStatusCategory.ObjectStatusCategoryType.Warning:
                        statusCategory = CivilModel.WarningsCategory;
                        break;
                    }

                if (statusCategory == null)
                    {
                    throw new Exception ("Unknown  ObjectStatusCategory type.");
                    }

                GeometricObjectStatus objectStatus = new GeometricObjectStatus(statusCategory, applicationId, objectName, shortMessage, longMessage, spriteLocation, geometricSpace);
                objectStatus.ErrorID = errorTag;
                m_objectStatusList.Add(objectStatus);

                return objectStatus;
                }//end if m_civil Model

            return null;

            }//end AddGeometricObjectStatusMessage

        /// <summary>
        /// The setter replaces the whole list, so later adds and removals act on the new one.
        /// </summary>
        internal IList ObjectStatusList
            {
            get { return m_objectStatusList; }
            set { m_objectStatusList = value; }
            }//end ObjectStatusList


        /// <summary>
        /// Returns a new list, so callers can change it without touching the source's own list. The
        /// foreach casts each entry to ObjectStatus; null entries are skipped, while a non-null
        /// entry of another type throws InvalidCastException.
        /// </summary>
        public IList<ObjectStatus> GetAllObjectStatusMessages()
            {
            List<ObjectStatus> objectStatusList = new List<ObjectStatus>();
            foreach (ObjectStatus objectStatus in m_objectStatusList)
                {
                if (objectStatus == null)
                    {
                    // It may be valid for the list to be empty.
                    continue;
                    }

                objectStatusList.Add(objectStatus);
                }//end for each objectStatus

            return objectStatusList;
            }//end GetAllObjectStatusMessages

        #endregion Object Status

        #region IDTMSource, IDTMSourceOld Interface Implementation

        //All of the triangulation parameters. Done be the factory.  Can exted by the derived classes for defaults when creating rules.

        /// <summary>
        /// Point tolerance used to triangulate the C3D TinEntity.
        /// </summary>
        public double PointTolerance
            {
            get { return m_pointTolerance; }
            // Setting this raises no PropertyChanged and does not update the target DTM; only
            // SetTriangulationParameters pushes values to the DTM.
            set { m_pointTolerance = value; }
            }


        /// <summary>
        /// Line tolerance used to triangulate the C3D TinEntity.
        /// </summary>
        public double LineTolerance
            {
            // Like PointTolerance, the setter stores the value only.
            get { return m_lineTolerance; }
            set { m_lineTolerance = value; }
            }

        /// <summary>
        /// Maximum side used for the C3D TinEntity triangulation. Set this value to -1.0 if you do not want any limitation on triangles'sides length.
        /// </summary>
        public double MaxSideLength
            {
            get { return m_maxSideLength; }
            set
                {
                // Raises PropertyChanged with empty EventArgs after storing, even when the value
                // did not change; the target DTM is not updated here.
                m_maxSideLength = value;

                if (PropertyChanged != null)
                    PropertyChanged (this, new EventArgs());
                }
            }

        /// <summary>
        /// When Crossing Breaklines and Outer boundary works.  Used in DTMSourcetStringData, DTMSourceEditRule to triangulate.
        /// </summary>
        public OptionEntry<DTMEdgeOption> EdgeOption
            {
            get { return m_edgeOption; }
            set
                {
                // Replaces the whole OptionEntry instance, including the one whose value was
                // adopted from the target DTM, and raises PropertyChanged as MaxSideLength does.
                m_edgeOption = value;

                if (PropertyChanged != null)
                    PropertyChanged (this, new EventArgs());
                }
            }

        public void SetTriangulationParameters (double pointTolerance, double lineTolerance, DTMEdgeOption edgeOption, double maxSide)
            {
            // Uses exact equality on the doubles: any difference, however small, counts as a
            // change and is written to the target DTM.
            if (pointTolerance == m_pointTolerance && lineTolerance == m_lineTolerance && edgeOption == m_edgeOption.Value && maxSide == m_maxSideLength) // Much simpler without members for each parameter.
                return;

            m_pointTolerance = pointTolerance;
            m_lineTolerance = lineTolerance;
            m_edgeOption.Value = edgeOption;
            m_maxSideLength = maxSide;

            // Without a target, the values stay on the source alone; a later SetTargetDTMEntitity
            // call with updateTriangulationParameters true would replace them with the new DTM's
            // values.
            if (TargetDTMEntity != null)
                {
                TargetDTMEntity.DTM.SetTriangulationParameters (m_pointTolerance, m_lineTolerance, m_edgeOption.Value, m_maxSideLength);
                }
            }//end SetTriangulationParameters

        public event EventHandler PropertyChanged;

        protected void OnPropertyChanged()
            {
            if (PropertyChanged != null)
                PropertyChanged (this, new EventArgs());
            }

        /// <summary>
        /// Returns a new adapter bound to this source on each call.
        /// </summary>
        public DTMEntityErrorAdapter GetDTMEntityErrorAdapter()
            {
            return new DTMEntitySourceErrorAdapter(this);
            }

        /// <summary>
        /// The base does nothing for either value of the flag; overrides supply the edits.
        /// </summary>
        public virtual void ApplyEdits(DTM dtm, bool preTrianglution)
            { }

        public void CheckDTM (GeometricSpace geometricSpace, IObjectTracker objectSpace)
            {
            // Passes the target's current DTM, the target entity and this source, together with
            // both spaces, to DTMEntityErrorFactory; a source without a target throws here.
            DTMEntityErrorFactory.CheckDTM (TargetDTMEntity.DTM, TargetDTMEntity, this, geometricSpace, objectSpace);
            }

        public virtual DTMEntityReportHelper GetDTMEntityReportHelper()
            {
            return new DTMEntitySourceHelper (TargetDTMEntity);
            }

        public string SaveDTM ()
            {
            // Path.GetTempFileName creates an empty, uniquely named file that Save then writes;
            // the caller holds the returned path until RestoreDTM deletes it.
            string tempFile = Path.GetTempFileName ();
            TargetDTMEntity.DTM.Save (tempFile);
            return tempFile;
            }

        public void RestoreDTM (string tempFile, IObjectSpace objectSpace)
            {
            // Loads the saved DTM, assigns it to the target, touches and persists the target, then
            // closes the current transaction. The temporary file is deleted only after all of
            // these succeed, so an exception earlier leaves it on disk.
            DTM dtm = DTM.CreateFromFile (tempFile);
            TargetDTMEntity.AssignDTM (dtm);
            TargetDTMEntity.Touch ();
            objectSpace.PersistChanges(TargetDTMEntity);
            objectSpace.CloseCurrentTransaction ();
            File.Delete (tempFile);
            }

        /// <summary>
        /// Both flags default to false; derived sources override them to opt in.
        /// </summary>
        public virtual bool DisableConflictResolution => false;

        public virtual bool AllowManualEdit => false;

        #endregion IDTMSource, IDTMSourceOld Interface Implementation
        }
    }
