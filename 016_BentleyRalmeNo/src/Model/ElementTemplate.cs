using System;
using System.Collections.Generic;
using System.IO;
using Bentley.DgnPlatformNET.XDataTree;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.CadSystem;
using Bentley.RalmeNo.Graphics;

namespace Bentley.RalmeNo.Model
{
    /// <summary>
    /// Addin implementation of the element template
    /// </summary>
    public class ElementTemplate : Entity, ISyncronizable
    {
        #region Element Template Getter from Dgnlibs

        /// <summary>
        /// Get Element Template From Dgnlibs
        /// </summary>
        /// <param name="name">name of model</param>
        /// <returns>element template with the model provided</returns>
        static private ElementTemplate GetElementTemplateFromDgnLibs(string name)
        {
            // Builds a provider that records the template whose path equals the given name, then
            // asks the library model manager to load the libraries so the provider gets a chance
            // to find it. The result is null when no factory service is registered, when the
            // factory returns no manager, or when no loaded library holds a template with that
            // path.
            IDgnLibModelManager dgnLibModelManger = null;
            IDgnLibModelManagerFactory dgnLibModelManagerFactory;
            DgnLibModelProvider dgnLibModelProvider = new DgnLibModelProvider(name);
            if (ServiceManager.Instance.TryGetService(out dgnLibModelManagerFactory))
            {
                dgnLibModelManger = dgnLibModelManagerFactory.Create(dgnLibModelProvider);
            }
            if (dgnLibModelManger != null)
            {
                // The provider's Template is filled only as a side effect of this load, so it must
                // run before Template is read.
                dgnLibModelManger.LoadLibraryFiles(true);
            }
            return dgnLibModelProvider.Template;
        }

        #endregion

        #region Construction

        #region Root File

        /// <summary>
        /// Starts with an empty holder so SetRootFile works on a freshly built template.
        /// Persistence can swap in another holder through RootFileHolder.
        /// </summary>
        private IObjectHolder m_rootFileHolder = new ObjectHolder();
        internal IObjectHolder RootFileHolder
        {
            get { return m_rootFileHolder; }
            set { m_rootFileHolder = value; }
        }

        internal void SetRootFile(RootFile rootFile)
        {
            m_rootFileHolder.ObjectReference = rootFile;
        }

        #endregion

        /// <summary>
        /// Protected empty constructor for generic operation
        /// (Create by delegate must be defined and pointing to this operation)
        /// </summary>
        protected ElementTemplate() {}

        /// <summary>
        /// Create by delegate method
        /// </summary>
        /// <returns>Created  element template</returns>
        static internal ElementTemplate Create()
        {
            return new ElementTemplate();
        }

        /// <summary>
        /// Construct a new element template from an element cell library
        /// </summary>
        /// <param name="path">path to the template</param>
        /// <param name="rootFile">current root file</param>
        internal ElementTemplate(string path, RootFile rootFile)
        {
            // The proxy resolves the library template with the same path once, here, and every
            // later symbology, level or display query is forwarded to it.
            m_elementTemplateProxy = new NewElementTemplateProxy(path);
            SetRootFile(rootFile);
        }
        internal ElementTemplate(ElementTemplate source, RootFile rootFile)
        {
            // Copies the source's path and keeps the source itself as the template that queries
            // are forwarded to. Passing false asks the source for its own point definition rather
            // than a default one.
            m_elementTemplateProxy = new NewElementTemplateProxy(source.Path, source, source.CreatePointDefinitionForTemplate(/* Don't want to create the Point definition as default */false));
            SetRootFile(rootFile);
        }
        #endregion

        #region Element Template Proxy Section

        /// <summary>
        /// Stays null after the protected constructor until AssignElementTemplateProxy runs. Path
        /// dereferences it without a check, while the other accessors fall back to empty results.
        /// </summary>
        private IElementTemplateProxy m_elementTemplateProxy; // Proxy possessed by element template

        /// <summary>
        /// Assign element template proxy
        /// </summary>
        /// <param name="proxy">proxy to be assigned</param>
        internal void AssignElementTemplateProxy(IElementTemplateProxy proxy) { m_elementTemplateProxy = proxy; }

        /// <summary>
        /// Element Template Path
        /// </summary>
        public string Path
        {
            get
            {
                return m_elementTemplateProxy.GetPath();
            }
        }
        internal IElementTemplateProxy Proxy { get { return m_elementTemplateProxy; } }

        /// <summary>
        /// Get Symbology of the template
        /// </summary>
        /// <param name="resolveByLevel">If resolved by level or not</param>
        /// <returns>The symbology associated to the template</returns>
        public Symbology GetSymbology(bool resolveByLevel = false)
        {
            // With no proxy yet, this returns a default symbology instead of throwing.
            if (Proxy == null)
                return new Symbology();
            return Proxy.GetSymbology(resolveByLevel);
        }

        /// <summary>
        /// Create point definition for the template
        /// </summary>
        /// <param name="createDefault">Create default?</param>
        /// <returns>The created point definition</returns>
        public Dgn.PointDefinition CreatePointDefinitionForTemplate(bool createDefault)
        {
            if (Proxy == null)
                return null;
            return (Proxy.CreatePointDefinitionForTemplate(createDefault));
        }

        /// <summary>
        /// Sets up elements display parameters
        /// </summary>
        /// <param name="viewContext">Current display context</param>
        /// <param name="parameters">The display parameter</param>
        /// <param name="resolveByLevel">If resolved by level</param>
        public void SetElementDisplayParameters(IViewContext viewContext, IElemDisplayParams parameters, bool resolveByLevel)
        {
            if (Proxy != null)
                Proxy.SetElementDisplayParameters(viewContext, parameters, resolveByLevel);
        }

        /// <summary>
        /// Get Level where element template is drawn
        /// </summary>
        /// <returns>Level of the element template</returns>
        public string GetLevel()
        {
            if (Proxy == null)
                return string.Empty;
            return Proxy.GetLevel();
        }

        /// <summary>
        /// Object containing all params 
        /// </summary>
        /// <returns>Get XDataTree Node</returns>
        public XDataTreeNode GetXDataTreeNode()
        {
            if (Proxy != null)
                return Proxy.GetXDataTreeNode();
            return default(XDataTreeNode);
        }

        /// <summary>
        /// Used only during a library load: the loader calls LoadApplicationModel for each library
        /// model, and the first cached template with a matching path is kept. Returning true
        /// reports a match.
        /// </summary>
        private class DgnLibModelProvider : IDgnLibModelProvider, IDgnLibConfigProvider
        {
            private ElementTemplate m_template;
            private string m_name;

            internal DgnLibModelProvider(string name)
            {
                m_name = name;
            }
            public ElementTemplate Template
            {
                get { return m_template; }
            }
            public bool LoadApplicationModel(IObjectSpace objectSpace, string fileName, string modelName)
            {
                // Compares by exact, case-sensitive string equality on Path, so paths that differ
                // only in case do not match.
                foreach (ElementTemplate el in objectSpace.GetCachedObjectSet(typeof(ElementTemplate)))
                {
                    if (m_name == el.Path)
                    {
                        m_template = el;
                        return true;
                    }
                }
                return false;
            }
            /// <summary>
            /// Names the configuration variables that list the library files to load, in the order
            /// they are yielded.
            /// </summary>
            IEnumerable<string> IDgnLibConfigProvider.GetConfigVariable()
            {
                yield return "CIVIL_CONTENTMANAGEMENTDGNLIBLIST";
                yield return "MS_DGNLIBLIST";
            }
        }

        /// <summary>
        /// Element Template New Proxy 
        /// </summary>
        internal class NewElementTemplateProxy: IElementTemplateProxy
        {
            private string m_path;
            private ElementTemplate m_originalTemplate;
            private Dgn.PointDefinition m_pointDefinition;
            /// <summary>
            /// Looks the library template up immediately, so building this proxy triggers a library
            /// load.
            /// </summary>
            public NewElementTemplateProxy(string path)
            {
                m_path = path;
                m_originalTemplate = GetElementTemplateFromDgnLibs(path);
            }
            public NewElementTemplateProxy(string path, ElementTemplate original, Dgn.PointDefinition pointDef)
            {
                m_path = path;
                m_originalTemplate = original;
                m_pointDefinition = pointDef;
            }
            public string GetPath()
            {
                return m_path;
            }
            public Dgn.PointDefinition CreatePointDefinitionForTemplate(bool createDefault)
            {
                // Hands out a clone so callers can change the definition without touching the
                // stored one.
                if (m_pointDefinition != null)
                    return m_pointDefinition.Clone();
                // With no stored definition, a new chord-length definition is returned whatever
                // createDefault is.
                return new Dgn.PointDefinition() { Type = Dgn.PointDefinitionType.ChordLength };
            }
            public void SetElementDisplayParameters(IViewContext viewContext, IElemDisplayParams parameters, bool resolveByLevel)
            {
                if (m_originalTemplate != null)
                    m_originalTemplate.Proxy.SetElementDisplayParameters(viewContext, parameters, resolveByLevel);
            }
            public Symbology GetSymbology(bool resolveByLevel = false)
            {
                // With no library template found, this falls back to fixed values instead of null.
                if (m_originalTemplate == null)
                    return new Symbology(0xFFFFFF, 1, -1);
                return m_originalTemplate.Proxy.GetSymbology(resolveByLevel);
            }
            public string GetLevel()
            {
                // Returns an empty level when no library template was found.
                return (m_originalTemplate == null) ? "" : m_originalTemplate.Proxy.GetLevel();
            }
            public XDataTreeNode GetXDataTreeNode()
            {
                if (m_originalTemplate != null)
                    return m_originalTemplate.Proxy.GetXDataTreeNode();
                return default(XDataTreeNode);
            }
        }
        public interface IElementTemplateProxy
        {
            string GetPath();
            Symbology GetSymbology(bool resolveByLevel = false);
            string GetLevel();
            Dgn.PointDefinition CreatePointDefinitionForTemplate(bool createDefault);
            void SetElementDisplayParameters(IViewContext viewContext, IElemDisplayParams parameters, bool resolveByLevel);
            XDataTreeNode GetXDataTreeNode();
        }
        #endregion

        #region Sync

        /// <summary>
        /// Event when sync
        /// </summary>
        public virtual void OnSyncFrom(IObjectTracker targetObjectSpace, DataSetModel targetModel, IObjectTracker libraryObjectSpace, Entity sourceEntity, Action<INamedEntity> presentationSync)
        { }
        /// <summary>
        /// Copies template parameters from the source into this template's data tree, then runs the
        /// subclass hook, then persists. A source that is not an ElementTemplate is ignored and
        /// nothing is persisted.
        /// </summary>
        public void SyncFrom(IObjectTracker targetObjectSpace, DataSetModel targetDatasetModel, IObjectTracker libraryObjectSpace, Entity sourceEntity, Action<INamedEntity> presentationSync)
        {
            ElementTemplate elementTemplate = sourceEntity as ElementTemplate;
            if (elementTemplate == null)
                return;
            Dgn.ElementTemplateParamsHelper.Syncronize(this.GetXDataTreeNode(), elementTemplate.GetXDataTreeNode());
            OnSyncFrom(targetObjectSpace, targetDatasetModel, libraryObjectSpace, sourceEntity, presentationSync);
            // Persisting comes last so that changes made by the OnSyncFrom override are saved as
            // well.
            targetObjectSpace.PersistChanges(this);
        }
        #endregion
    }
}
