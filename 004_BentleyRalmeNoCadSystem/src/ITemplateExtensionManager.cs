/*
 * Template tool data is extended through plugins. Each ITemplateExtender names an EC class and
 * schema, fills data for new template instances, converts instances for export and import, and
 * gets session start, shutdown and new-design-file calls. ITemplateExtensionManager collects
 * extenders and context menu providers. It also exposes the current tool and its data node,
 * synchronizes settings with the current tool and fills filter and menu lists. IToolDataNode is a
 * node of tool data typed by UIType; it holds EC instances and can be written.
 */
using Bentley.ECObjects.UI;

namespace Bentley.RalmeNo.CadSystem
{
    public interface ITemplateExtender
    {
        string ClassName { get; }
        Bentley.ECObjects.Schema.IECSchema Schema { get; }
        void CreateNewInstanceData(IToolDataNode newTemplateInstance);
        Bentley.ECObjects.Instance.IECInstance ConvertToExportInstance(Bentley.ECObjects.Instance.IECInstance ecInstance, IToolDataNode fragmentCollectionProcessed);
        Bentley.ECObjects.Instance.IECInstance ConvertFromImportInstance(Bentley.ECObjects.Instance.IECInstance importedInstance);
        void SessionStart();
        void SessionShutdown();
        void HandleNewDesignFileEvent();
    }

    public interface ITemplateExtensionManager
    {
        void AddTemplateExtender(ITemplateExtender templateExtender);

        string CurrentToolName();
        IToolDataNode CurrentToolNode { get; }
        bool SynchronizeWithCurrentToolSettings(Bentley.ECObjects.Instance.IECInstance settings);
        void TemplateToolReloading();

        void AddCustomToolContextMenuProvider(IECContextMenuProvider provider);

        string DefaultTemplatePath { get; }
        bool StoreCommandDefaults { get; }

        void FillFilterAndMenuLists(ECFilterList filterlist, ECMenuProviderList menuList);


        /// <summary>
        /// Returns the properties of the element behind a located hit as an EC instance list.
        /// </summary>
        Bentley.ECObjects.Instance.ECInstanceList GetElementProperties( IHitPath hitpath );
    }

    public enum UIType
    {
        /// <summary>
        /// None is zero, so a default UIType value reads as None.
        /// </summary>
        None = 0,
        NamedTool,
        ToolContainer,
        NamedToolRef,
        UserMenuItem
    }

    public interface IToolDataNode
    {
        bool IsApplicationData { get; }
        Bentley.ECObjects.Instance.IECInstance FindECInstance( Bentley.ECObjects.Schema.IECClass ecClass );
        string Name { get; }
        UIType UIType { get; }
        bool IsReadOnly { get; }
        Bentley.ECObjects.Instance.ECInstanceList ECInstanceList { get; }
        void Write();
    }
}
