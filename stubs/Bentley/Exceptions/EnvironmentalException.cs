// Stand-in for the host's exception for a fault of the environment (Bentley.Exceptions.EnvironmentalException): something
// the program expects to find is missing.
namespace Bentley.Exceptions
{
    public class EnvironmentalException : System.Exception
    {
        public EnvironmentalException(string message)
            : base(message)
        {
        }
    }
}
