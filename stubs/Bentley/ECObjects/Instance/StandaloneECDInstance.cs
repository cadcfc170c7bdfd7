// Stand-in for the host's stand-alone EC instance (Bentley.ECObjects.Instance.StandaloneECDInstance): an instance of a
// class, not yet in any repository.
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Instance
{
    public class StandaloneECDInstance : ECDInstance
    {
        public StandaloneECDInstance(IECClass ecClass)
            : base(ecClass)
        {
        }
    }
}
