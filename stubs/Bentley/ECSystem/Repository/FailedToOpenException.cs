// Stand-in for the host's exception for a repository that cannot be opened (Bentley.ECSystem.Repository.FailedToOpenException).
namespace Bentley.ECSystem.Repository
{
    public class FailedToOpenException : System.Exception
    {
        public FailedToOpenException(string message)
            : base(message)
        {
        }
    }
}
