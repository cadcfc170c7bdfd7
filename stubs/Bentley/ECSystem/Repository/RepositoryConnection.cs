// Stand-in for the host's connection to an EC repository (Bentley.ECSystem.Repository.RepositoryConnection): a location
// opened in a session.
using Bentley.ECSystem.Session;

namespace Bentley.ECSystem.Repository
{
    public class RepositoryConnection
    {
        public RepositoryConnection(ECSession session, string location)
        {
            Session = session;
            Location = location;
        }

        public ECSession Session { get; }
        public string Location { get; }

        /// <summary>The name the connection is shown under: its location's file name.</summary>
        public string DisplayLabel
        {
            get { return string.IsNullOrEmpty(Location) ? string.Empty : System.IO.Path.GetFileNameWithoutExtension(Location); }
        }

        /// <summary>The plug-in and location the connection was opened for.</summary>
        public RepositoryIdentifier RepositoryIdentifier { get; set; }
    }
}
