using System.Collections;
using System.ComponentModel;
using Bentley.RalmeNo.Application;
using System.Collections.Generic;
using Bentley.RalmeNo.Objects;
using Bentley.GeoCoordinatesNET;
using System;
using Bentley.Exceptions;
using Bentley.RalmeNo.Dgn;

namespace Bentley.RalmeNo.Model
{
    /// <summary>
    /// Error asserts in debug builds and returns null, OK returns null, CreateNew always creates,
    /// and CreateNewIfNotReadOnly creates only in a writable object space.
    /// </summary>
    public enum ModelAbsenceOption
    {
        Error,
        OK,
        CreateNew,
        CreateNewIfNotReadOnly,
    }

    /// <summary>
    /// A Object that represents a Bentley Civil UXFile.
    /// </summary>
    public class CivilModel : Entity, ISyncId
    {
        protected CivilModel()
        {
        }
        internal static CivilModel Create()
        {
            return new CivilModel();
        }
        
        #region internal methods
      
        private IEnumerable m_rootFileHolder;
        private RootFile m_notPersistedStateRootFile;

        private string m_fileName;
         /// <summary>
        /// File name of the associated DGN file.
        /// </summary>
        [Description("File name of the associated DGN file."),
        Category("RalmeNo")]
        public string FileName
        {
            get { return m_fileName; }
            set { m_fileName = value; }
        }

        private string m_modelName;
        /// <summary>
        /// Model name of the associated DGN file.
        /// </summary>
        [Description("Model name of the associated DGN file."),
        Category("RalmeNo")]
        public string ModelName
        {
            get { return m_modelName; }
            set { m_modelName = value; }
        }

        private BaseGCS m_gcs = null;

        /// <summary>
        /// GCS of the associated DGN/DBX file.
        /// </summary>
        [Description("GCS of the associated DGN/DBX file."),
        Category("RalmeNo")]
        public BaseGCS GCS
        {
            get { return m_gcs; }
            set { m_gcs = value; }
        }

        private IObjectHolder m_errorsCategoryHolder = new ObjectHolder();
        private IObjectHolder m_warningsCategoryHolder = new ObjectHolder();
        private IObjectHolder m_informationCategoryHolder = new ObjectHolder();

        private IEnumerable<DataSetModel> DataSetModels
        {
            get
            {
                if(m_dataSetModelList != null)
                foreach (object item in m_dataSetModelList)
                {
                    DataSetModel datasetModel = item as DataSetModel;

                    if (datasetModel != null)
                        yield return datasetModel;
                }
            }
        }

        [Description("Provides access to the root file for this Bentley Civil UXFile."),
       Category("RalmeNo")]
        public RootFile RootFile
        {
            get
            {
                // Returns the first item from the persisted holder; if it is empty, falls back to
                // the root file found during Initialize.
                foreach (object o in m_rootFileHolder)
                {
                    return (RootFile)o;                   
                }
                return m_notPersistedStateRootFile;            
            }
        }

        [Description("Provides access to the error category for this Civil UXFile."),
        Category("RalmeNo")]
        public ObjectStatusCategory ErrorsCategory
        {
            get { return m_errorsCategoryHolder.ObjectReference as ObjectStatusCategory; }
        }

        [Description("Provides access to the warning category for this Civil UXFile."),
        Category("RalmeNo")]
        public ObjectStatusCategory WarningsCategory
        {
            get { return m_warningsCategoryHolder.ObjectReference as ObjectStatusCategory; }
        }

        [Description("Provides access to the information category for this Civil UXFile."),
        Category("RalmeNo")]
        public ObjectStatusCategory InformationCategory
        {
            get { return m_informationCategoryHolder.ObjectReference as ObjectStatusCategory; }
        }

        #region Internals

        internal IList DataSetModelList
        {
            get { return m_dataSetModelList; }
            set { m_dataSetModelList = value; }
        }

        internal IEnumerable RootFileHolder
        {
            set { m_rootFileHolder = value; }
        }

        internal IObjectHolder ErrorsCatetoryHolder
        {
            get { return m_errorsCategoryHolder; }
            set { m_errorsCategoryHolder = value; }
        }

        internal IObjectHolder WarningsCategoryHolder
        {
            get { return m_warningsCategoryHolder; }
            set { m_warningsCategoryHolder = value; }
        }

        internal IObjectHolder InformationCategoryHolder
        {
            get { return m_informationCategoryHolder; }
            set { m_informationCategoryHolder = value; }
        }

        #region Initialization
        /// <summary>
        /// True for CreateNew, or for CreateNewIfNotReadOnly when the object space is not read
        /// only.
        /// </summary>
        static private bool CreateNewInObjectSpace(IObjectSpace objSpace, ModelAbsenceOption opts)
        {
            // If there is no CivilModel in the project:
            //      - if the user asks to create it if it does not exist, or to create it when the objSpace is RW, we create it,
            //      - otherwise we return null
            return opts == ModelAbsenceOption.CreateNew || (opts == ModelAbsenceOption.CreateNewIfNotReadOnly && !objSpace.ReadOnly);
        }

        public static CivilModel GetCivilModel(IObjectSpace objSpace, GetModelOptions options)
        {
            // A null object space gives null whatever the options.
            if (null == objSpace)
                return null;

            CivilModel theModel = null;
            ObjectSet civilModels = objSpace.GetCachedObjectSet(typeof(CivilModel));
            if (!civilModels.IsEmpty)
            {
                bool found = false;
                // More than one cached CivilModel throws, so each object space holds at most one.
                foreach (CivilModel model in civilModels)
                {
                    if (found)
                        throw new System.Exception("Found More than one Civil Model.");

                    found = true;
                    theModel = model;
                }
            }

            if (null == theModel && CreateNewInObjectSpace(objSpace, options.AbsenceOption))
            {
                // A new model gets a fresh sync id, and Initialize must run before PersistChanges
                // so that the categories and file data are saved.
                theModel = new CivilModel(true);
                theModel.Initialize(objSpace);

                objSpace.PersistChanges(theModel);
            }

            // Under Error, a missing model asserts in debug builds only; release builds return
            // null.
            if (null == theModel && options.AbsenceOption == ModelAbsenceOption.Error)
                System.Diagnostics.Debug.Assert(false);
            return theModel;
        }

        /// <summary>
        /// Return the only CivilModel in the given objSpace. If it doesn't exist and the objSpace is not read only we create one.
        /// </summary>
        /// <param name="objSpace">The given ObjSpace</param>
        /// <returns>the only CivilModel in the given objSpace. (if not exist we create one and return it);</returns>
        internal static CivilModel GetCivilModelAndCreateIfDontExistAndNotReadOnly(IObjectSpace objSpace)
        {
            return GetCivilModel(objSpace, GetModelOptions.CreateIfNotExistAndNotReadOnly());
        }

        /// <summary>
        /// Return the only CivilModel in the given objSpace. (if not exist return null)
        /// </summary>
        /// <param name="objSpace">The given ObjSpace</param>
        /// <returns>the only CivilModel in the given objSpace. (if not exist return null)</returns>
        public static CivilModel GetCivilModelAndAllowDontExist(IObjectSpace objSpace)
        {
            return GetCivilModel(objSpace, GetModelOptions.AllowDoNotExist);
        }

        /// <summary>
        /// Return the only CivilModel in the given objSpace. If it doesn't exist we create one.
        /// </summary>
        /// <param name="objSpace">The given ObjSpace</param>
        /// <returns>the only CivilModel in the given objSpace. (if not exist we create one and return it);</returns>
        public static CivilModel GetCivilModelAndCreateIfDontExist(IObjectSpace objSpace)
        {
            return GetCivilModel(objSpace, GetModelOptions.CreateIfNotExist);
        }

        /// <summary>
        /// Return the only CivilModel in the given objSpace. If it doesn't exist we return null. the object space.
        /// </summary>
        /// <param name="objSpace">The given ObjSpace</param>
        /// <returns>the only CivilModel in the given objSpace. (if not exist return null. Asserts in debug version.)</returns>
        /// <remarks>Like civil notion where there can be only one civil model in the file.</remarks>
        public static CivilModel GetCivilModelAndCheckIfExist(IObjectSpace objSpace)
        {
            return GetCivilModel(objSpace, GetModelOptions.CheckIfExist); 
        }

        private void Initialize(IObjectSpace objSpace)
        {
            // Each new model gets its own error, warning and information categories.
            this.m_errorsCategoryHolder.ObjectReference = new ObjectStatusCategory(new OptionEntry<ObjectStatusCategory.ObjectStatusCategoryType>(ObjectStatusCategory.ObjectStatusCategoryType.Error));
            this.m_warningsCategoryHolder.ObjectReference = new ObjectStatusCategory(new OptionEntry<ObjectStatusCategory.ObjectStatusCategoryType>(ObjectStatusCategory.ObjectStatusCategoryType.Warning));
            this.m_informationCategoryHolder.ObjectReference = new ObjectStatusCategory(new OptionEntry<ObjectStatusCategory.ObjectStatusCategoryType>(ObjectStatusCategory.ObjectStatusCategoryType.Information));

            ObjectSet rootFiles;
            rootFiles = objSpace.GetCachedObjectSet(typeof(RootFile));
            // Anything other than exactly one RootFile goes to the throwing policy; if that does
            // not throw, the first one found is still used.
            if (1 != rootFiles.Count)
                Bentley.Exceptions.ThrowingPolicy.Apply(new Exception("Can't find RootFile"));

            var iter = rootFiles.GetEnumerator();
            if (iter.MoveNext())
                this.m_notPersistedStateRootFile = iter.Current as RootFile;

            m_modelName = objSpace.Connection.Model.ModelName;
            ActiveDgnModel aDgnModel = objSpace.Connection.Model as ActiveDgnModel;
            // File name and coordinate system are filled only for an ActiveDgnModel; otherwise
            // they stay null.
            if (aDgnModel != null)
            {
                m_fileName = aDgnModel.DgnModel.GetDgnFile().GetDocument().FileName;
                m_gcs = DgnGCS.FromModel(aDgnModel.DgnModel, true);
            }
        }
        #endregion

        #endregion

        #region DataSet Model

        public static T GetOrCreateDataSetModel<T>(IObjectSpace objectSpace, IDataSetModelFactory<T> datasetModelFactory, GetModelOptions options) where T : DataSetModel
        {
            CivilModel civilModel = GetCivilModel(objectSpace, options);
            if (null == civilModel)
                return default(T);
            
            // Creation of the dataset model follows the same absence rules as the CivilModel
            // itself.
            T retVal = civilModel.GetOrCreateDataSetModel<T>(objectSpace, datasetModelFactory, CreateNewInObjectSpace(objectSpace, options.AbsenceOption));
            if (null == retVal)
                if (options.AbsenceOption == ModelAbsenceOption.Error)
                    System.Diagnostics.Debug.Assert(false);

            return retVal;
        }

        /// <summary>
        /// An existing model of type T is returned as is; a new one is added and persisted only
        /// when createIfDontExist is set.
        /// </summary>
        public T GetOrCreateDataSetModel<T>(IObjectTracker objectSpace, IDataSetModelFactory<T> datasetModelFactory, bool createIfDontExist) where T : DataSetModel
        {
            T datasetModel = this.GetDataSetModel<T>();
            if (null != datasetModel)
                return datasetModel;
            if (createIfDontExist)
            {
                DataSetModel model = datasetModelFactory.CreateDataSetModel();
                if (model != null)
                {
                    // The list can be nulled through the internal setter, so it is recreated
                    // before adding.
                    if (null == m_dataSetModelList)
                        m_dataSetModelList = new List<DataSetModel>();
                    m_dataSetModelList.Add(model);
                    objectSpace.PersistChanges(this);
                }

                // Returns null when the factory's model is not a T, even though that model was
                // already added and persisted.
                return model as T;

            }

            return default(T);
        }

        #region ISyncId Implementation

        [DoNotCopy]
        SyncId m_syncId = SyncId.Empty;

        public SyncId SyncId
        {
            get { return m_syncId; }
            internal set
            {
                // A null sync id is rejected by the check before it is stored.
                SyncId.VerifySyncIdIsNotNull(value);
                m_syncId = value;
            }
        }

        protected internal CivilModel(bool assignNewSyncId)
        {
            if (assignNewSyncId)
            {
                m_syncId = SyncId.NewSyncId();
            }
        }

        public void SetSyncId(SyncId syncId)
        {
            // The id is checked before it is assigned, so this is not a plain setter.
            SyncId.VerifySyncIdToBeAssigned(syncId);
            m_syncId = syncId;
        }

        #endregion

        public bool IsActive
        {
            get { return m_active; }
            set { m_active = value; }
        }

        bool m_active = true;

        /// <summary>
        /// Return the DataSetModel of type T that exists in the CivilModel 
        /// Null if there is no such.
        /// </summary>
        /// <typeparam name="T">The type of the DataSetModel</typeparam>
        /// <returns>The DataSetModel.</returns>
        public T GetDataSetModel<T>() where T : DataSetModel
        {
            // The first model assignable to T wins, so a derived type stored earlier can shadow a
            // later one.
            if (m_dataSetModelList != null)
                foreach (DataSetModel model in DataSetModels)
                {
                    T retModel = model as T;
                    if (retModel != null)
                        return retModel;
                }

            return default(T);
        } 
        #endregion // DataSet Model

        #endregion // internal methods

        #region BrowsableBase

        #region Extensions

        private IList m_dataSetModelList = new ArrayList();

        #endregion

        #endregion
    }
}
