namespace Bentley.RalmeNo.CadSystem
{
    /// <summary>
    /// A sub-menu of edit actions (IEditActionArray.CreateEditActionSubMenu): itself an action of the menu it is added
    /// to, holding the actions added to it.
    /// </summary>
    public interface IEditActionSubMenu : IEditActionArray, IEditAction
    {
    }
}
