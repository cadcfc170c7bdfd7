/*
 * Links the detailing data set to the geometric model and holds its portal and conic slope name
 * sets, each behind its own object holder. Every public lookup funnels into GetModelDetailingModel
 * with one GetModelOptions value. That method passes the same options to the geometric model
 * lookup and to GetOrCreateDataSetModel, which is handed ModelDetailingModelFactory. When a
 * detailing model comes back, it attaches the geometric model and persists the detailing model.
 * The two name sets are created lazily the first time their getters run.
 */
using System.Xml.XPath;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.GeometryModel.RoadwayDesigner;
using Bentley.RalmeNo.GeometryModel.ContentManagement;

namespace Bentley.RalmeNo.GeometryModel.ModelDetailing
{
    public class ModelDetailingModel : DataSetModel
    {
        /// <summary>
        /// The holders keep these references on the model. The internal *Holder properties below
        /// expose them, and their setters replace a whole holder, not just the object it refers to.
        /// </summary>
        IObjectHolder m_geometryModelHolder = new ObjectHolder();
        IObjectHolder m_portalEntityNameSetHolder = new ObjectHolder();
        IObjectHolder m_conicSlopeEntityNameSetHolder = new ObjectHolder();

        internal ModelDetailingModel()
        {
            
        }

        internal void Initialize()
        {
            
        }
        internal static ModelDetailingModel Create()
        {
            return new ModelDetailingModel();
        }
        internal static ModelDetailingModelFactory GetFactory()
        {
            return new ModelDetailingModelFactory();
        }

        public static ModelDetailingModel GetModelDetailingModelAndAllowDontExist(IObjectSpace objectSpace)
        {
            return GetModelDetailingModel(objectSpace, GetModelOptions.AllowDoNotExist);
        }

        public static ModelDetailingModel GetModelDetailingModelAndCheckIfExist(IObjectSpace objectSpace)
        {
            return GetModelDetailingModel(objectSpace, GetModelOptions.CheckIfExist);
        }

        public static ModelDetailingModel GetModelDetailingModelAndCreateIfDontExist(IObjectSpace objectSpace)
        {
            return GetModelDetailingModel(objectSpace, GetModelOptions.CreateIfNotExist);
        }

        public static ModelDetailingModel GetModelDetailingModel(IObjectSpace objectSpace, GetModelOptions opts)
        {
            // The geometric model is fetched with the same options as the detailing model, so it
            // can be null under AllowDoNotExist or CheckIfExist. It is still assigned below, so a
            // null here clears the stored link.
            GeometricModel geomModel = GeometricModel.GetGeometricModel(objectSpace, opts);
            ModelDetailingModel modelDetailingModel = CivilModel.GetOrCreateDataSetModel<ModelDetailingModel>(objectSpace, new ModelDetailingModelFactory(), opts);
            if (null != modelDetailingModel)
            {
                modelDetailingModel.GeometricModel = geomModel;
                // PersistChanges runs on every successful lookup, even when the geometric model
                // link is unchanged.
                objectSpace.PersistChanges(modelDetailingModel);
            }
            return modelDetailingModel;
        }
        public GeometricModel GeometricModel
        {
            get { return (GeometricModel)m_geometryModelHolder.ObjectReference; }
            set { m_geometryModelHolder.ObjectReference = value; }
        }
        public PortalEntityNameSet PortalEntityNameSet
        {
            get
            {
                // The new set is created only while the holder is empty, so later calls return the
                // same instance. This getter does not persist it.
                if (null == m_portalEntityNameSetHolder.ObjectReference)
                {
                    m_portalEntityNameSetHolder.ObjectReference = ModelDetailing.PortalEntityNameSet.Create ();
                }
                return m_portalEntityNameSetHolder.ObjectReference as PortalEntityNameSet;
            }
        }

        /// <summary>
        /// Uses the same lazy pattern as PortalEntityNameSet, with its own holder.
        /// </summary>
        public ConicSlopeEntityNameSet ConicSlopeEntityNameSet
        {
            get 
            {
                if (null == m_conicSlopeEntityNameSetHolder.ObjectReference)
                {
                    m_conicSlopeEntityNameSetHolder.ObjectReference = ModelDetailing.ConicSlopeEntityNameSet.Create();
                }
                return m_conicSlopeEntityNameSetHolder.ObjectReference as ConicSlopeEntityNameSet;
            }
        }

        internal IObjectHolder GeometricModelHolder
        {
            get { return m_geometryModelHolder; }
            set { m_geometryModelHolder = value; }
        }
        internal IObjectHolder PortalEntityNamesetHolder
        {
            get { return m_portalEntityNameSetHolder; }
            set { m_portalEntityNameSetHolder = value; }
        }
        internal IObjectHolder ConicSlopeEntityNameSetHolder
        {
            get { return m_conicSlopeEntityNameSetHolder; }
            set { m_conicSlopeEntityNameSetHolder = value; }
        }
        /// <summary>
        /// This factory is passed to GetOrCreateDataSetModel. CreateDataSetModel pairs Create with
        /// Initialize, so a model built through it has always had Initialize called.
        /// </summary>
        internal class ModelDetailingModelFactory : IDataSetModelFactory<ModelDetailingModel>
        {
            ModelDetailingModel IDataSetModelFactory<ModelDetailingModel>.CreateDataSetModel()
            {
                ModelDetailingModel newModel = ModelDetailingModel.Create();
                newModel.Initialize();
                return newModel;
            }
        }
    }
}
