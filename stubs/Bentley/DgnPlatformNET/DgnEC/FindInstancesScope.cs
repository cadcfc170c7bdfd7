// Stand-in for the host's EC search scope (Bentley.DgnPlatformNET.DgnEC.FindInstancesScope): a model and the options.
namespace Bentley.DgnPlatformNET.DgnEC
{
    public class FindInstancesScope
    {
        private FindInstancesScope(DgnModelRef modelRef, FindInstancesScopeOption option)
        {
            ModelRef = modelRef;
            Option = option;
        }

        internal DgnModelRef ModelRef { get; }
        internal FindInstancesScopeOption Option { get; }

        public static FindInstancesScope CreateScope(DgnModelRef modelRef, FindInstancesScopeOption option)
        {
            return new FindInstancesScope(modelRef, option);
        }
    }
}
