/*
 * Holds one process-wide session object, set through RegisterSession; Instance stays null until
 * that call. A concrete subclass supplies the active model and the default station format
 * settings, and the public properties fetch these on every read.
 */
namespace Bentley.RalmeNo.Formatting
    {
    internal abstract class Session
        {
        private static Session s_instance;

        public Session()
            { }

        internal static Session Instance
            {
            get { return s_instance; }
            }

        internal static void RegisterSession(Session session)
            {
            // A later registration replaces the earlier session.
            s_instance = session;
            }

        public Bentley.DgnPlatformNET.DgnModel ActiveModel
            {
            get { return _GetActiveModel(); }
            }

        protected abstract Bentley.DgnPlatformNET.DgnModel _GetActiveModel();

        public IStationFormatSettings DefaultStationFormatSettings
            {
            get { return _GetDefaultStationFormatSettings(); }
            }

        protected abstract IStationFormatSettings _GetDefaultStationFormatSettings();
        }
    }
