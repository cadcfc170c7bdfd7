using System.Collections.Generic;

namespace Bentley.RalmeNo.CadSystem
{
    /// <summary>
    /// What a graphical filter scan found (IGraphicalFilterManager.GetFilter): the matching items.
    /// </summary>
    public interface IGraphicalFilterResult : IEnumerable<IGraphicalFilterResultItem>
    {
    }
}
