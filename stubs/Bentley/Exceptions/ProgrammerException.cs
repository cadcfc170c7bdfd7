// Stand-in for the host's exception for a programming error (Bentley.Exceptions.ProgrammerException).
namespace Bentley.Exceptions
{
    public class ProgrammerException : System.Exception
    {
        public ProgrammerException(string message)
            : base(message)
        {
        }
    }
}
