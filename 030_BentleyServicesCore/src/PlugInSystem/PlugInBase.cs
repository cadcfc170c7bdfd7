namespace Bentley.Services.Core.PlugInSystem
{
    /// <summary>
    /// The base of every plug-in a <see cref="PlugInDictionary{T}"/> finds in a folder's assemblies: public concrete
    /// subclasses with a parameterless constructor, kept under their internal name.
    /// </summary>
    public abstract class PlugInBase
    {
        /// <summary>The unique name the plug-in is kept under (its full type name unless it says otherwise).</summary>
        public virtual string InternalPlugInName
        {
            get { return GetType().FullName; }
        }

        /// <summary>The name shown to users; several plug-ins may share it.</summary>
        public abstract string UserFriendlyPlugInName { get; }
    }
}
