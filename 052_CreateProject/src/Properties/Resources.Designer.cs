// The part's string resources (Properties/Resources.resx): where and how FM reaches the financial-management service.
namespace CreateProject.Properties {

    internal class Resources {

        private static global::System.Resources.ResourceManager resourceMan;

        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (resourceMan == null)
                    resourceMan = new global::System.Resources.ResourceManager("CreateProject.Properties.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        /// <summary>The service's address.</summary>
        internal static string ServiceLocation {
            get { return ResourceManager.GetString("ServiceLocation"); }
        }

        /// <summary>The HTTP method of the request.</summary>
        internal static string ServiceVerb {
            get { return ResourceManager.GetString("ServiceVerb"); }
        }

        /// <summary>The content type of the JSON request.</summary>
        internal static string ServiceContentType {
            get { return ResourceManager.GetString("ServiceContentType"); }
        }
    }
}
