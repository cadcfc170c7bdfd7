/*
 * Creates edit actions, submenus and separators, each tagged with a priority, and collects actions
 * through AddEditAction. Each action also carries a label, an enabled flag, a menu mark, an icon
 * name and its DoEditActionHandler.
 */
namespace Bentley.RalmeNo.CadSystem
{
    public interface IEditActionArray
    {
        IEditAction CreateEditAction( EditActionPriority Priority, string label, bool enabled, EditActionMenuMark mark, DoEditActionHandler doEditAction, string iconName );
        IEditActionSubMenu CreateEditActionSubMenu( EditActionPriority Priority, string label );
        IEditAction CreateSeparator( EditActionPriority Priority );
        void AddEditAction( IEditAction action );
    }
}
