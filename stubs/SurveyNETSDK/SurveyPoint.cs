// Stand-in for the survey SDK's point (Bentley.SurveyNET.SDK.SurveyPoint): a survey point of the survey engine, found
// from its element. The engine is not stood in for, so no element here is a survey point (CreateFromElement gives null).
using Bentley.DgnPlatformNET.Elements;
using Bentley.RalmeNo.SDK;

namespace Bentley.SurveyNET.SDK
{
    public class SurveyPoint
    {
        private SurveyPoint()
        {
        }

        public string Name { get; private set; }
        public string Feature { get; private set; }
        public string Description { get; private set; }
        public double Easting { get; private set; }
        public double Northing { get; private set; }
        public double Elevation { get; private set; }
        public Element Element { get; private set; }

        /// <summary>The survey point the element draws, or null when it draws none.</summary>
        public static SurveyPoint CreateFromElement(ConsensusConnection connection, Element element)
        {
            return null;
        }
    }
}
