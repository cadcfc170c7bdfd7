// Stand-in for the host's set of EC instance lists (Bentley.ECObjects.Instance.ECInstanceListSet), as a property pane
// shows them; an instance added on its own makes a list of one.
using System.Collections.Generic;

namespace Bentley.ECObjects.Instance
{
    public class ECInstanceListSet : List<ECInstanceList>
    {
        public void Add(IECInstance instance)
        {
            Add(new ECInstanceList { instance });
        }
    }
}
