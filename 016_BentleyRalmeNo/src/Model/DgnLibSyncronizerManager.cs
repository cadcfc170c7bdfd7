 #if CIVIL
namespace Bentley.RalmeNo.Model
{
	using System;
	using System.Collections.Generic;
	using Bentley.RalmeNo.Objects;

	public class DgnLibSyncronizerManager
	{
        Dictionary<string, ISyncronizableDatasetModelManager> m_syncronizableManagers = new Dictionary<string, ISyncronizableDatasetModelManager>();

        public delegate void Registration();
        Dictionary<string, Registration> m_RegistrationRoutines = new Dictionary<string, Registration>();
        private static DgnLibSyncronizerManager s_DgnLibSyncronizerManager;

        public static DgnLibSyncronizerManager Instance
        {
            get
            {
                if (s_DgnLibSyncronizerManager == null)
                {
                    s_DgnLibSyncronizerManager = new DgnLibSyncronizerManager();
                }
                return s_DgnLibSyncronizerManager;
            }
        }

        public void Register(ISyncronizableDatasetModelManager manager)
        {
            string type = manager.GetType().ToString();
            m_syncronizableManagers.Remove(type);
            m_syncronizableManagers.Add(type, manager);
        }

        public void Register(string managerUniqueType, Registration routine)
        {
            m_RegistrationRoutines.Remove(managerUniqueType);
            m_RegistrationRoutines.Add(managerUniqueType, routine);
        }

        private IEnumerable<ISyncronizableDatasetModelManager> GetSyncronizableManagers()
        {
            foreach (Registration routine in m_RegistrationRoutines.Values)
            {
                routine();
            }

            foreach (ISyncronizableDatasetModelManager manager in m_syncronizableManagers.Values)
            {
                yield return manager;
            }
        }

        public static void SyncronizeDGNLibContent(IObjectSpace currentObjectSpace, Action<INamedEntity> presentationSync, Func<INamedEntity, bool> syncronized)
        {
            CivilModel.GetCivilModelAndAllowDontExist(currentObjectSpace);

            foreach (ISyncronizableDatasetModelManager manager in Instance.GetSyncronizableManagers())
            {
                manager.PreSyncronizeDGNLibContent(currentObjectSpace);
                manager.SyncronizeDGNLibContent(currentObjectSpace, presentationSync, syncronized);
            }

            currentObjectSpace.PersistBulk();
            currentObjectSpace.StartBulkMode();

            foreach (ISyncronizableDatasetModelManager manager in Instance.GetSyncronizableManagers())
            {
                manager.PostSyncronizeDGNLibContent(currentObjectSpace);
            }

        }
	}
}
#endif
