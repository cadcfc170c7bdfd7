/*
 * Turns engine status codes into managed results, passing them to Throw.
 */
namespace Bentley.InRoads.Sdk.Common
{
    public abstract partial class Error
    {
        internal static void CheckStandard(int status)
        {
            Throw(status);
        }

        internal static bool CheckBool(int status)
        {
            if(status==1)
            {
                return true;
            }
            if(status==0)
            {
                return false;
            }
            // Any status other than 1 or 0 goes to Throw; false follows if it returns.
            Throw(status);
            return false;
        }
    }
}
