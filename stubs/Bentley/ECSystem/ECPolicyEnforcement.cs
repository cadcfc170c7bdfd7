// Stand-in for the host's kind of policy enforcement (Bentley.ECSystem.ECPolicyEnforcement).
namespace Bentley.ECSystem
{
    public enum ECPolicyEnforcement
    {
        /// <summary>An assertion holds where it has a value.</summary>
        Existence = 0,
    }
}
