namespace Bentley.RalmeNo.Objects
{
    /// <summary>An object that writes its state as text (the object browser's dump).</summary>
    public interface IDumpable
    {
        void Dump(System.IO.StringWriter sw);
    }
}
