using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Collections.Concurrent;
using System.Linq;

using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;

using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.RalmeNo.Objects;
using ST = System.Threading.Tasks;

using ADMS = Bentley.RalmeNo.Objects.RuleManagement;

using Bentley.RalmeNo.Annotation;
namespace Bentley.RalmeNo.Model
{
    /// <summary>
    /// Addin implementation of the root file
    /// </summary>
    public sealed class RootFile: Entity
    {
        #region Accessors
        #region Create
        /// <summary>
        /// Private so that instances come only from Create, which the persistence layer calls, and
        /// not from outside code.
        /// </summary>
        private RootFile() { }

        /// <summary>
        /// Create method used for serialization
        /// </summary>
        /// <returns>The created root file</returns>
        static internal RootFile Create()
        {
            return new RootFile();
        }
        #endregion

        #region Elements Templates
        /// <summary>
        /// Assigned by the persistence layer. It must be set before any lookup, because the getter
        /// enumerates it without a null check.
        /// </summary>
        private IEnumerable m_elementTemplateEnumerable;
        /// <summary>
        /// Holds templates created on demand that are not yet in the persisted set. It is created
        /// lazily and never cleared here, so entries stay visible to lookups.
        /// </summary>
        private List<ElementTemplate> m_notPersistedStateElementTemplateList;

        internal IEnumerable ElementsTemplates
        {
            private get
            {
                // Persisted entries are yielded first, so a persisted template wins over an
                // unpersisted one with the same path.
                foreach (ElementTemplate e in m_elementTemplateEnumerable)
                    yield return e;
                if (m_notPersistedStateElementTemplateList != null)
                {
                    foreach (ElementTemplate e in m_notPersistedStateElementTemplateList)
                        yield return e;
                }
            }
            set { m_elementTemplateEnumerable = value; }
        }

        /// <summary>
        /// Linear search by exact path. Returns null for a null or empty path and when nothing
        /// matches.
        /// </summary>
        public ElementTemplate GetTemplate(string path)
        {
            if (string.IsNullOrEmpty(path))
                return null;
            foreach (ElementTemplate elementTemplate in this.ElementsTemplates)
                if (elementTemplate.Path == path)
                    return elementTemplate;
            return null;
        }

        /// <summary>
        /// Looks the template up first, so repeated calls with one path return the same instance
        /// and add no duplicates to the pending list.
        /// </summary>
        public ElementTemplate GetOrCreateTemplate(string path)
        {
            if (string.IsNullOrEmpty(path))
                return null;
            ElementTemplate template = GetTemplate(path);
            if (template == null)
            {
                if (m_notPersistedStateElementTemplateList == null)
                    m_notPersistedStateElementTemplateList = new List<ElementTemplate>();

                // The constructor resolves the path against the libraries. When nothing is found,
                // the template still exists but returns fallback values.
                template = new ElementTemplate(path, this);
                m_notPersistedStateElementTemplateList.Add(template);
            }
            return template;
        }
        /// <summary>
        /// Like the path overload, but a new template copies from the given source instead of
        /// loading libraries. An existing template with the source's path is returned as is,
        /// without syncing it.
        /// </summary>
        public ElementTemplate GetOrCreateTemplate(ElementTemplate sourceElementTemplate)
        {
            if (sourceElementTemplate == null || string.IsNullOrEmpty(sourceElementTemplate.Path))
                return null;
            ElementTemplate template = GetTemplate(sourceElementTemplate.Path);
            if (template == null)
            {
                if (m_notPersistedStateElementTemplateList == null)
                    m_notPersistedStateElementTemplateList = new List<ElementTemplate>();

                template = new ElementTemplate(sourceElementTemplate, this);
                m_notPersistedStateElementTemplateList.Add(template);
            }
            return template;
        }

        #endregion

        #region Dimension Styles
        /// <summary>
        /// Same two-part scheme as the element templates: persisted styles come from the
        /// persistence layer, and styles created on demand are kept in a lazily created list.
        /// </summary>
        private IEnumerable m_dimensionStyleEnumerable;
        private List<DimensionStyle> m_notPersistedStateDimensionStyleList;

        /// <summary>
        /// Dimension Styles Accessor
        /// </summary>
        internal IEnumerable DimensionStyles
        {
            private get
            {
                foreach (DimensionStyle e in m_dimensionStyleEnumerable)
                    yield return e;
                if (m_notPersistedStateDimensionStyleList != null)
                {
                    foreach (DimensionStyle e in m_notPersistedStateDimensionStyleList)
                        yield return e;
                }
            }
            set { m_dimensionStyleEnumerable = value; }
        }

        /// <summary>
        /// Retrieve a specific dimension style based on its name
        /// </summary>
        /// <param name="name">The name of the dimension style</param>
        /// <returns>The required dimension style</returns>
        public DimensionStyle GetDimensionStyle(string name)
        {
            if (string.IsNullOrEmpty(name))// Check Early exits
                return null;
            foreach (DimensionStyle dimensionStyle in this.DimensionStyles)// Loop all instances from the corresponding list
                if (dimensionStyle.Name == name)// Make sure we have the dimension style
                    return dimensionStyle;// Simply return the dimension style
            return null;// We didn't find anything currently
        }

        /// <summary>
        /// Retrieve or Create the dimension style
        /// </summary>
        /// <param name="name">Name of the dimension style</param>
        /// <returns>The dimension style retrieved or created</returns>
        public DimensionStyle GetOrCreateDimensionStyle(string name)
        {
            if (string.IsNullOrEmpty(name))// Early exit
                return null;
            DimensionStyle dimensionStyle = GetDimensionStyle(name);// Try to retrieve the dimension style
            if (dimensionStyle == null)
            {
                if (m_notPersistedStateDimensionStyleList == null)
                    m_notPersistedStateDimensionStyleList = new List<DimensionStyle>();

                dimensionStyle = new DimensionStyle(name, this);
                m_notPersistedStateDimensionStyleList.Add(dimensionStyle);
            }
            return dimensionStyle;
        }
        /// <summary>
        /// Matches by the source's name only. A new style is built from the source and joins the
        /// pending list.
        /// </summary>
        public DimensionStyle GetOrCreateDimensionStyle(DimensionStyle sourceDimensionStyle)
        {
            if (sourceDimensionStyle == null || string.IsNullOrEmpty(sourceDimensionStyle.Name))
                return null;
            DimensionStyle dimensionStyle = GetDimensionStyle(sourceDimensionStyle.Name);
            if (dimensionStyle == null)
            {
                if (m_notPersistedStateDimensionStyleList == null)
                    m_notPersistedStateDimensionStyleList = new List<DimensionStyle>();

                dimensionStyle = new DimensionStyle(sourceDimensionStyle, this);
                m_notPersistedStateDimensionStyleList.Add(dimensionStyle);
            }
            return dimensionStyle;
        }

        #endregion

        #region Text Styles
        /// <summary>
        /// Same two-part scheme as the dimension styles. The enumerable must be set before any
        /// lookup.
        /// </summary>
        private IEnumerable m_dgnTextStyleEnumerable;
        private List<DgnTextStyle> m_notPersistedStateDgnTextStyleList;

        /// <summary>
        /// GetText Styles Accessor
        /// </summary>
        internal IEnumerable DgnTextStyles
        {
            private get
            {
                foreach (DgnTextStyle e in m_dgnTextStyleEnumerable)
                    yield return e;
                if (m_notPersistedStateDgnTextStyleList != null)
                {
                    foreach (DgnTextStyle e in m_notPersistedStateDgnTextStyleList)
                        yield return e;
                }
            }
            set { m_dgnTextStyleEnumerable = value; }
        }

        /// <summary>
        /// Retrieve a specific dgn text style based on its name
        /// </summary>
        /// <param name="name">The name of the text style</param>
        /// <returns>The required text style</returns>
        public DgnTextStyle GetTextStyle(string name)
        {
            if (string.IsNullOrEmpty(name))// Check Early exits
                return null;
            foreach (DgnTextStyle dgnTextStyle in this.DgnTextStyles)// Loop all instances from the corresponding list
                if (dgnTextStyle.Name == name)// Make sure we have the text style
                    return dgnTextStyle;// Simply return the text style
            return null;// We didn't find anything currently
        }

        /// <summary>
        /// Retrieve or Create the dgn text style
        /// </summary>
        /// <param name="name">Name of the text style</param>
        /// <returns>The text style retrieved or created</returns>
        public DgnTextStyle GetOrCreateTextStyle(string name)
        {
            if (string.IsNullOrEmpty(name))// Early exit
                return null;
            DgnTextStyle dgnTextStyle = GetTextStyle(name);// Try to retrieve the text style
            if (dgnTextStyle == null)
            {
                if (m_notPersistedStateDgnTextStyleList == null)
                    m_notPersistedStateDgnTextStyleList = new List<DgnTextStyle>();

                dgnTextStyle = new DgnTextStyle(name, this);
                m_notPersistedStateDgnTextStyleList.Add(dgnTextStyle);
            }
            return dgnTextStyle;
        }
        /// <summary>
        /// Matches by the source's name only. A new style is built from the source and joins the
        /// pending list.
        /// </summary>
        public DgnTextStyle GetOrCreateTextStyle(DgnTextStyle sourceDgnTextStyle)
        {
            if (sourceDgnTextStyle == null || string.IsNullOrEmpty(sourceDgnTextStyle.Name))
                return null;
            DgnTextStyle dgnTextStyle = GetTextStyle(sourceDgnTextStyle.Name);
            if (dgnTextStyle == null)
            {
                if (m_notPersistedStateDgnTextStyleList == null)
                    m_notPersistedStateDgnTextStyleList = new List<DgnTextStyle>();

                dgnTextStyle = new DgnTextStyle(sourceDgnTextStyle, this);
                m_notPersistedStateDgnTextStyleList.Add(dgnTextStyle);
            }
            return dgnTextStyle;
        }
        #endregion
        #endregion
    }
}
