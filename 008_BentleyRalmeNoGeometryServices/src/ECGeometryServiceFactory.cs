using System;
using Bentley.ECSystem;
using Bentley.ECSystem.Configuration;
using Bentley.ECSystem.Extensibility;
using Bentley.Exceptions;

namespace Bentley.RalmeNo.Geometry.Services
{
    /// <summary>
    /// Base factory that resolves the service lead for a geometry service type
    /// </summary>
    /// <typeparam name="TService">The service type</typeparam>
    /// <typeparam name="TServicePolicy">The service policy type</typeparam>
    /// <typeparam name="TProvider">The provider type</typeparam>
    public class ECGeometryServiceFactory<TService, TServicePolicy, TProvider>
        where TService : ECGeometryService<TServicePolicy, TProvider>
        where TServicePolicy : ECPolicy, new()
        where TProvider : ECProvider<TServicePolicy>
    {
        /// <summary>
        /// The application setting that holds the full name of the service lead type
        /// </summary>
        protected static readonly string APPSETTING_SERVICELEAD = typeof(TService).Name + "Lead";

        /// <summary>
        /// Static fields of a generic class exist once per closed type, so each
        /// TService/TServicePolicy/TProvider combination caches its own lead and has its own lock.
        /// </summary>
        private static TService s_serviceLead = default(TService);
        private static object s_synchroot = new object();

        /// <summary>
        /// Initializes a new instance of the factory.
        /// </summary>
        protected ECGeometryServiceFactory()
        {
        }

        /// <summary>
        /// Gets the service lead
        /// </summary>
        /// <returns>The service lead</returns>
        protected static TService GetService()
        {
            // The unlocked check skips locking once the lead is set. The second check inside the
            // lock stops a thread that was waiting from initializing again.
            if (s_serviceLead == null)
            {
                lock (s_synchroot)
                {
                    if (s_serviceLead == null)
                    {
                        InitializeServiceLead();
                    }
                }
            }

            return s_serviceLead;
        }

        private static void InitializeServiceLead()
        {
            // The key is the service type's simple name plus "Lead", e.g.
            // "GeometryHandlerServiceLead" for GeometryHandlerService. A null setting lets any
            // implementation become the lead.
            string leadTypeName = ConfigurationRoot.GetAppSetting(APPSETTING_SERVICELEAD);
            Type[] implementations = ExtensionDirectory.GetImplementationsOf(typeof(TService));
            if (implementations != null)
            {
                foreach (Type implementation in implementations)
                {
                    // With no configured name, the first implementation in directory order that
                    // has a shared instance wins. With a name, only the type whose FullName
                    // matches exactly is considered.
                    if (leadTypeName == null || implementation.FullName == leadTypeName)
                    {
                        TService[] services = (TService[])ExtensionDirectory.GetSharedImplementationsOf(implementation);
                        if (services != null && services.Length != 0)
                        {
                            s_serviceLead = services[0];
                            break;
                        }
                    }
                }
            }

            // Failing to find a lead throws instead of caching null, so a later call repeats the
            // lookup.
            if (s_serviceLead == null)
            {
                string message;
                if (leadTypeName != null)
                {
                    message = "The specified service lead type <" + leadTypeName + "> does not exist";
                }
                else
                {
                    message = "There are no registered service providers implementing <" + typeof(TService).Name + ">";
                }

                throw ThrowingPolicy.Apply(new Exception(message));
            }
        }

        /// <summary>
        /// Registers an implementation of the service
        /// </summary>
        /// <param name="serviceImplementation">The implementing type</param>
        /// <param name="setAsDefaultLead">True to make it the service lead when none is configured</param>
        public static void RegisterServiceImplementation(Type serviceImplementation, bool setAsDefaultLead)
        {
            // A configured lead is never overwritten, so an existing app setting takes precedence
            // over this default. Registering after the lead has been cached does not change the
            // cached lead.
            if (setAsDefaultLead && ConfigurationRoot.GetAppSetting(APPSETTING_SERVICELEAD) == null)
            {
                ConfigurationRoot.SetAppSetting(APPSETTING_SERVICELEAD, serviceImplementation.FullName);
            }

            ExtensionDirectory.AddInterfaceImplementation(typeof(TService), serviceImplementation);
        }
    }
}
