// Stand-in for the host's EC session (Bentley.ECSystem.Session.ECSession): the scope repository connections are opened in.
namespace Bentley.ECSystem.Session
{
    public class ECSession
    {
        public ECSession(string name)
        {
            Name = name;
        }

        public string Name { get; }
    }
}
