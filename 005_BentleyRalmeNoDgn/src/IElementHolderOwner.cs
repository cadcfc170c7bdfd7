namespace Bentley.RalmeNo.Dgn
{
    /// <summary>
    /// Told by an <see cref="ElementHolder"/> whenever its element descriptor is replaced or extracted.
    /// </summary>
    public interface IElementHolderOwner
    {
        void DescriptorChanged(ElementHolder holder);
    }
}
