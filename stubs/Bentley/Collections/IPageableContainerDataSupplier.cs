// Stand-in for the host's supplier of a pageable container's items (Bentley.Collections.IPageableContainerDataSupplier<T>).
using System.Collections.Generic;

namespace Bentley.Collections
{
    public interface IPageableContainerDataSupplier<T>
    {
        IEnumerable<T> Items { get; }
    }
}
