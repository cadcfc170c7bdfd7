namespace Bentley.RalmeNo.Objects.Presentation.Impl
{
    /// <summary>
    /// Renames a category node: it may change the new name; false keeps the old one.
    /// </summary>
    public delegate bool CategoryRenameAction(CategoryNavObject node, ref string newName);
}
