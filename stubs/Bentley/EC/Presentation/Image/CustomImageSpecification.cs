// Stand-in for the host's custom image specification (Bentley.EC.Presentation.Image.CustomImageSpecification), for
// 019's iModel image provider: the image monikers of a class when expanded, collapsed and as an instance, applied to a
// class as its "CustomImageSpecification" custom attribute.
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.EC.Presentation.Image
{
    public class CustomImageSpecification
    {
        private static ECClass attributeClass;

        public CustomImageSpecification(string expandedMoniker, string collapsedMoniker, string instanceMoniker)
        {
            ExpandedMoniker = expandedMoniker;
            CollapsedMoniker = collapsedMoniker;
            InstanceMoniker = instanceMoniker;
        }

        public string ExpandedMoniker { get; }

        public string CollapsedMoniker { get; }

        public string InstanceMoniker { get; }

        public void ApplyTo(IECClass ecClass)
        {
            if (attributeClass == null)
            {
                ECClass cls = new ECClass("CustomImageSpecification") { IsCustomAttribute = true };
                cls.Add(new ECProperty("ExpandedMoniker", Bentley.ECObjects.ECObjects.StringType));
                cls.Add(new ECProperty("CollapsedMoniker", Bentley.ECObjects.ECObjects.StringType));
                cls.Add(new ECProperty("InstanceMoniker", Bentley.ECObjects.ECObjects.StringType));
                attributeClass = cls;
            }
            IECInstance attribute = attributeClass.CreateInstance();
            attribute["ExpandedMoniker"].StringValue = ExpandedMoniker;
            attribute["CollapsedMoniker"].StringValue = CollapsedMoniker;
            attribute["InstanceMoniker"].StringValue = InstanceMoniker;
            ecClass.SetCustomAttribute(attribute);
        }
    }
}
