// Stand-in for the host's description of a class change (Bentley.ECObjects.Schema.ClassChangeInfo): the class that changed.
namespace Bentley.ECObjects.Schema
{
    public class ClassChangeInfo
    {
        public ClassChangeInfo(IECClass changedClass)
        {
            ChangedClass = changedClass;
        }

        public IECClass ChangedClass { get; }
    }
}
