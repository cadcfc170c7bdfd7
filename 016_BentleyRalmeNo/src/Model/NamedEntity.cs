using System.ComponentModel;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Application;
using Bentley.DgnPlatformNET.Elements;
using Element = Bentley.DgnPlatformNET.Elements.Element;
using Bentley.ECSystem3;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects;
using Bentley.ECObjects.Schema.CustomAttribute;
using Bentley.ECObjects.XML;
using Bentley.DgnPlatformNET;
using System.Xml.Serialization;

namespace Bentley.RalmeNo.Model
{    
    /// <summary>
    /// This class is an Entity that has a name.
    /// </summary>
    /// <remarks>
    /// Users that derive from this call must note that while reading NamedEntities
    /// from Civil files. Users cannot assume that the Name is available in the constructor.
    /// If your object MAY BE BOUND to a Civil file, then you cannot assume that a NamedEntity
    /// (PI, TransitionType, FeatureDefinition, CrossSection, ...) can assume the name is known
    /// at constructor time. It is ONLY known when InitializeName() is called. For objects
    /// NOT bound to a Civil file, the Getter can work all the time.
    /// </remarks>
    public abstract class NamedEntityReferenced : NamedEntity
    {
    }

    /// <summary>
    /// This class is an embedded object and is either persisted with its container or referenced.
    /// </summary>
    public abstract class NamedEntityEmbedded : NamedEntity
    {
        [Browsable(false)]
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            // The base checks run first, so this entry follows any logs they add.
            base.CheckIntegrity(report);
            if (this.NamedEntitySet == null)
                report.AddLog(true, this, "NamedEntityEmbedded that has no Name[" + this.GetType().Name + "]");
        }
    }
}
