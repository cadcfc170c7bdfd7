/*
 * A template extender that also activates tool data nodes as tools or as tasks.
 */
namespace Bentley.RalmeNo.CadSystem
{
    public interface IUIExtender : ITemplateExtender
    {
        void ActivateTool(IToolDataNode toolToActivate, bool postQueingCommand);
        void ActivateTask(IToolDataNode taskToActivate);
    }
}
