// The add-in's resource class (CytaTor.Properties.Resources): the add-in reads only its ResourceManager, for the
// add-in's (so far empty) localized strings in Resources.resx.
namespace CytaTor.Properties
{
    internal class Resources
    {
        private static global::System.Resources.ResourceManager resourceMan;

        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                    resourceMan = new global::System.Resources.ResourceManager("CytaTor.Properties.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }
    }
}
