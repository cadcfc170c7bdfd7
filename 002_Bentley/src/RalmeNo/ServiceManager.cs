using System;
using System.Collections.Generic;

namespace Bentley.RalmeNo
{
    /// <summary>
    /// Class that manages the registration and access of Civil services.
    /// </summary>
    public class ServiceManager
    {
        #region Private Data Members
        /// <summary>
        /// Holds a loader and creates the service on the first GetService. Loading is repeated on
        /// later calls for as long as the loader returns null.
        /// </summary>
        private class ServiceBucket<Service>
            where Service : class
        {
            public ServiceBucket(IServiceLoader<Service> loader)
            {
                m_serviceLoader = loader;
            }

            public Service GetService()
            {
                if (m_service == null)
                {
                    m_service = m_serviceLoader.LoadService();
                }

                return m_service;
            }

            IServiceLoader<Service> m_serviceLoader = null;
            Service m_service = null;
        }

        /// <summary>
        /// The lazy singleton is created without locking, so it assumes it is only used from a
        /// single thread.
        /// </summary>
        static ServiceManager s_instance = null;

        Dictionary<Type, object> m_services;
        #endregion // Private Data Members

        #region Private Methods
        private ServiceManager ()
            {
            // initialize the service containers
            m_services = new Dictionary<System.Type, object>();
            }
        #endregion 

        #region Public Methods
        /// <summary>
        /// Gets the ServiceManager singleton instance.
        /// </summary>
        public static ServiceManager Instance
            {
            get
                {
                if (s_instance == null)
                    s_instance = new ServiceManager();
                
                return s_instance;
                }
            
            }

        /// <summary>
        /// The GetService operation is used to obtain a pointer to a service object.
        /// </summary>
        /// <typeparam name="Service">Type of the service to retrieve</typeparam>
        /// <returns>An object that is of the requested Serivce type.</returns>
        /// <exception cref="System.Exception">A Service of Type + typeof(Service) + has not yet been registered with the service manager.</exception>
        public Service GetService<Service>()
            where Service : class
        {
            object serviceBucket;
            if (m_services.TryGetValue(typeof(Service), out serviceBucket))
            {
                // The cast relies on RegisterService storing ServiceBucket<Service> under
                // typeof(Service), which it always does.
                ServiceBucket<Service> bucket = serviceBucket as ServiceBucket<Service>;
                return bucket.GetService();
            }
            else
            {
                throw new System.Exception("A Service of Type " + typeof(Service).Name + " has not yet been registered with the service manager.");
            }
        }
        
        /// <summary>
        /// The TryGetService operation is used to obtain a pointer to a service object.
        /// </summary>
        /// <typeparam name="Service">Type of the service to retrieve</typeparam>
        /// <param name="service">The queried service object if it has been registered.</param>
        /// <returns>A value that indicates whether or not the requested service has been registered.  True if the service 
        /// has been registered, false otherwise.</returns>
        public bool TryGetService<Service>(out Service service)
            where Service : class
        {
            service = null;
            // only return the service if it has been registered...
            object serviceBucket;
            // A service that is registered but whose loader returns null still returns true, with
            // service set to null.
            if (m_services.TryGetValue(typeof(Service), out serviceBucket))
            {
                ServiceBucket<Service> bucket = serviceBucket as ServiceBucket<Service>;
                service = bucket.GetService();
                return true;
            }
            return false;
        }

        /// <summary>
        /// The RegisterService operation is used to register a Civil DGN service class with the service manager. 
        /// </summary>
        /// <typeparam name="Service">Type of the service to retrieve</typeparam>
        /// <param name="serviceLoader">A service loader object that can load the service upon the first GetService call.</param>
        /// <remarks>
        /// This method must be called by client applications prior to calling GetService.
        /// </remarks>
        public void RegisterService<Service>(IServiceLoader<Service> serviceLoader)
            where Service : class
        {
            // only add a new service if it hasn't been added yet...
            // this will prevent subsequent calls to this method from having
            // no possibility of ever returning a service.
            if (!m_services.ContainsKey(typeof(Service)))
                m_services.Add(typeof(Service), new ServiceBucket<Service>(serviceLoader));
        }
        #endregion // Public Methods
    } // ServiceManager    
}
