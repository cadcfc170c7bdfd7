// Stand-in for the host's set of EC instance lists (Bentley.ECObjects.Instance.ECInstanceListSet), as a property pane
// shows them.
using System.Collections.Generic;

namespace Bentley.ECObjects.Instance
{
    public class ECInstanceListSet : List<ECInstanceList>
    {
    }
}
