// Stand-in for the host's list of EC instances (Bentley.ECObjects.Instance.ECInstanceList).
using System.Collections.Generic;

namespace Bentley.ECObjects.Instance
{
    public class ECInstanceList : List<IECInstance>
    {
    }
}
