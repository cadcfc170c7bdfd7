// Stand-in for the host's policy assertion value (Bentley.ECSystem.PolicyAssertion): whether a service allows something.
namespace Bentley.ECSystem
{
    public class PolicyAssertion
    {
        public PolicyAssertion(bool value)
        {
            Value = value;
        }

        public bool Value { get; }
    }
}
