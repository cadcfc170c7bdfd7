// Stand-in for the host's LightweightClass.ForceCreateInstance (Bentley.ECObjects.Lightweight), for 019's presentation
// classes (which override it): an instance of the class even without data of the caller's.
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.Lightweight
{
    public partial class LightweightClass
    {
        public virtual IECInstance ForceCreateInstance()
        {
            return CreateInstance((object)null);
        }
    }
}
