// Stand-in for the host's IECPropertyValue.SetArrayIndex (099_BraviLia points an item's value at a member of its
// array): a lightweight value moves to that member; the stand-in's other values are not array members, so there is no
// member to point at.
namespace Bentley.ECObjects.Instance
{
    public static class ECPropertyValueSetArrayIndex
    {
        extension(IECPropertyValue value)
        {
            public void SetArrayIndex(int index)
            {
                Bentley.ECObjects.Lightweight.LightweightValue lightweight = value as Bentley.ECObjects.Lightweight.LightweightValue;
                if (lightweight != null)
                    lightweight.SetArrayIndex(index);
            }
        }
    }
}
