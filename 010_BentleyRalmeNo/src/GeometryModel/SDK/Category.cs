/*
 * Builds and holds a tree of named categories and template definitions, usually filled from XML by
 * LoadContent. Each Category keeps two dictionaries keyed by name, one for subcategories and one
 * for templates. The Add methods insert into them and point the child's Parent back at this
 * category, which GetPath walks. Lookups return null instead of throwing when a name is absent.
 */
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Xml;

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    public class Category : TemplateTreeItem
    {
        string m_name;
        IDictionary<string, Category> m_categories;
        IDictionary<string, TemplateDefinition> m_templates;

        internal Category(string strName) : base()
        {
            m_name = strName;
            m_categories = new Dictionary<string, Category>();
            m_templates = new Dictionary<string, TemplateDefinition>();
        }

        /// <summary>
        /// Returns false only for a null node. Otherwise it returns true, even when nested loads
        /// fail, since the recursive result is ignored. Child nodes other than Category and
        /// Template are skipped.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        internal bool LoadContent(XmlNode xmlNode, [MarshalAs(UnmanagedType.U1)] bool IsImperial)
        {
            if (null == xmlNode)
            {
                return false;
            }
            string name;
            foreach (XmlNode node in xmlNode.ChildNodes)  
            {
                // Nodes such as text or comments have a null attribute collection, so they and
                // unnamed nodes get the empty name. Two sibling categories that are unnamed or
                // share a name make Dictionary.Add throw.
                XmlAttribute nameAttribute = null != node.Attributes ? node.Attributes["name"] : null;
                if (null != nameAttribute)
                {
                    name = nameAttribute.Value;
                }
                else
                {
                    name = "";
                }
                if (node.Name == "Category")
                {
                    Category category = new Category(name);
                    // The child is attached before its own content loads, so its subtree is filled
                    // while it is already linked here.
                    AddCategory(category);
                    category.LoadContent(node, IsImperial);
                }
                else if(node.Name == "Template")
                {
                    // Templates are keyed by the definition's own Name, not by the name attribute
                    // read above.
                    TemplateDefinition pTemplate = TemplateDefinitionFactory.GetInstance().CreateTemplateDefinitionFromXml(node, IsImperial);
                    AddTemplate(pTemplate);
                }
            }
            return true;
        }

        public override string Name
        {
            get { return m_name; }
        }

        public IEnumerable<Category> Categories
        {
            get { return m_categories.Values; }
        }

        public IEnumerable<TemplateDefinition> Templates
        {
            get { return m_templates.Values; }
        }

        public void AddCategory(Category category)
        {
            // Null and this category itself are ignored silently. A duplicate name throws from
            // Dictionary.Add before Parent is set.
            if (null != category && category != this)
            {
                m_categories.Add(category.Name, category);
                category.SetParent(this);
            }
        }

        public void AddTemplate(TemplateDefinition templateDefine)
        {
            if (null != templateDefine)
            {
                m_templates.Add(templateDefine.Name, templateDefine);
                templateDefine.SetParent(this);
            }
        }

        public Category GetCategory(string strName)
        {
            Category category = null;
            m_categories.TryGetValue(strName, out category);
            return category;
        }

        public TemplateDefinition GetTemplate(string strName)
        {
            TemplateDefinition templateDefine = null;
            m_templates.TryGetValue(strName, out templateDefine);
            return templateDefine;
        }

    }
}
