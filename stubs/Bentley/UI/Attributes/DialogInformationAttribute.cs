// Stand-in for the host's dialog description attribute (Bentley.UI.Attributes.DialogInformationAttribute): the key-ins
// and title a dialog class is known by.
using System;

namespace Bentley.UI.Attributes
{
    [AttributeUsage(AttributeTargets.Class)]
    public sealed class DialogInformationAttribute : Attribute
    {
        public string OpenKeyin { get; set; }
        public string CloseKeyin { get; set; }
        public string EnglishTitle { get; set; }
        public string FeatureTrackingId { get; set; }
        public string SourceFile { get; set; }
    }
}
