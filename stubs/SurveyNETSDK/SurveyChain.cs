// Stand-in for the survey SDK's chain (Bentley.SurveyNET.SDK.SurveyChain): a survey chain of the survey engine, found
// from its element. The engine is not stood in for, so no element here is a survey chain (CreateFromElement gives null).
using Bentley.DgnPlatformNET.Elements;
using Bentley.RalmeNo.SDK;

namespace Bentley.SurveyNET.SDK
{
    public class SurveyChain
    {
        private SurveyChain()
        {
        }

        /// <summary>The survey chain the element draws, or null when it draws none.</summary>
        public static SurveyChain CreateFromElement(ConsensusConnection connection, Element element)
        {
            return null;
        }
    }
}
