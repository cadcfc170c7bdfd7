using System;
using System.Xml;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
{
/// <summary>
/// This class represents an End Condition Exception construct.
/// </summary>
public sealed class EndConditionExceptions : BaseCorridorElement
{
/// <summary>
/// Type of Constraint Exceptions
/// </summary>
public enum EndConditionExceptionsType
{
/// <summary>
/// OverrideLeft Exceptions type.
/// </summary>
OverrideLeft                = 0,

/// <summary>
/// OverrideRight Exceptions type.
/// </summary>
OverrideRight               = 1,

/// <summary>
/// TransitionLeft Exceptions type.
/// </summary>
TransitionLeft              = 2,

/// <summary>
/// TransitionRight Exceptions type.
/// </summary>
TransitionRight             = 3,

/// <summary>
/// BackboneOnlyLeftSide Exceptions type.
/// </summary>
BackboneOnlyLeftSide        = 4,

/// <summary>
/// BackboneOnlyRightSide Exceptions type.
/// </summary>
BackboneOnlyRightSide       = 5,
}

private bool                                      m_bBackboneOnly;
/// <summary>
/// The Value starts empty, and GetXml reads the empty string as a request to build a default
/// element with generated station children.
/// </summary>
private string                                    m_value       = "";
private bool                                      m_bEnabled    = true;
/// <summary>
/// A parameterless instance starts in OverrideLeft mode, the same as a non backbone-only exception.
/// </summary>
private OptionEntry<EndConditionExceptionsMode>   m_mode        = new OptionEntry<EndConditionExceptionsMode>(EndConditionExceptionsMode.OverrideLeft);
private string                                    m_description = "";

internal static EndConditionExceptions Create()
{
return new EndConditionExceptions();
}

private EndConditionExceptions()
: base(false)
{
}

/// <summary>
/// Tag for Corridor EndConditionExceptions rule.
/// </summary>
public static readonly Guid TAG_EndConditionExceptionsRule = new Guid("{71FC1495-C2FD-4f3e-A135-1FDB4605E657}");

/// <summary>
/// Constructor.
/// </summary>
internal EndConditionExceptions(CivilModel         civilModel,
                                PlanSpace          geometricSpace,
                                LinearEntity       horizontalReference,
                                DistanceDefinition distanceDefintion,
                                string             description,
                                EndConditionExceptionsMode  mode)
: base(civilModel, geometricSpace, horizontalReference, distanceDefintion)
{
// The rule is constructed here and tied to this element and its partial horizontal, and no field
// keeps a reference to it.
EndConditionExceptionsRule rule = new EndConditionExceptionsRule(civilModel, this, PartialHorizontal);

m_description = description;
m_mode.Value = mode;

// decompose backbone only mode into an override mode and an enabled property
// (this is transparent from users since the rule and gui does not understand
//  the BackboneOnlyLeftSide and BackboneOnlyRightSide modes).
switch (m_mode.Value)
    {
    // The two backbone-only modes are never kept in m_mode, which only holds OverrideLeft or
    // OverrideRight along with the m_bBackboneOnly flag.
    case EndConditionExceptionsMode.BackboneOnlyLeftSide:
        m_bBackboneOnly = true;
        m_mode.Value = EndConditionExceptionsMode.OverrideLeft;
        break;

    case EndConditionExceptionsMode.BackboneOnlyRightSide:
        m_bBackboneOnly = true;
        m_mode.Value = EndConditionExceptionsMode.OverrideRight;
        break;

    default:
        break;
    }

// The tag marks the partial horizontal rule as belonging to an end condition exception, so it can
// be told apart from other corridor rules.
PartialHorizontalRule.SetTag(TAG_EndConditionExceptionsRule);
}

/// <summary>
/// Gets or sets value indicating if the exception is enabled.
/// </summary>
public bool Enabled
{
get
    {
    return m_bEnabled;
    }
set
    {
    m_bEnabled = value;
    }
}

/// <summary>
/// Gets or sets value indicating if the exception applies to the backbone only.
/// </summary>
public bool BackboneOnly
{
get
    {
    return m_bBackboneOnly;
    }
set
    {
    m_bBackboneOnly = value;
    }
}

/// <summary>
/// Gets or sets value indicating the exception mode.
/// </summary>
public OptionEntry<EndConditionExceptionsMode> Mode
{
get
    {
    return m_mode;
    }
set
    {
    m_mode = value;
    }
}

/// <summary>
/// Gets or sets value indicating the exception description.
/// </summary>
public string Description
{
get
    {
    return m_description;
    }

set
    {
    m_description = value;
    }
}

/// <summary>
/// Gets or sets value indicating the exception value.
/// </summary>
public string Value
{
get
    {
    return m_value;
    }
set
    {
    m_value = value;
    }
}

/// <summary>
///  Load Exception data set from the XML element.
/// </summary>
/// <param name="ele">XML element receiving the exception data</param>
internal void SetXmlElement(XmlElement ele)
{
// An empty Value leaves ele untouched; a non-empty Value must be well-formed XML, or LoadXml
// throws.
if (Value.Length > 0)
    {
    XmlDocument document = new XmlDocument();
    document.LoadXml(Value);

    // Only the first child of the document is copied, and if it is not an element, such as a
    // comment or declaration, nothing is copied.
    XmlElement exceptionElement = document.FirstChild as XmlElement;

    if (null != exceptionElement)
        {
        foreach (XmlAttribute attr in exceptionElement.Attributes)
            {
            // SetAttribute overwrites attributes that already exist on ele, so values from Value
            // win over earlier ones.
            ele.SetAttribute(attr.Name, attr.Value);
            }

        ele.InnerXml = exceptionElement.InnerXml;
        }
    }
}

/// <summary>
/// Replace an entire XML Element with the value of the m_value for the station profile state.
/// </summary>
internal void ReplaceXmlElement (XmlDocument doc, XmlElement parentEle, string name)
{
// Only the first element with that tag name is replaced, and nothing is added when none exists or
// when Value is empty.
if (Value.Length > 0)
    {
    XmlNodeList nodeList = parentEle.GetElementsByTagName (name);

    if (nodeList.Count > 0)
        {
        XmlElement exceptionElement = doc.CreateElement(name);

        SetXmlElement (exceptionElement);

        // The match may be a deeper descendant that is not a direct child of parentEle, and
        // ReplaceChild throws in that case.
        parentEle.ReplaceChild (exceptionElement, nodeList[0]);
        }
    }
}

/// <summary>
/// Get the complete XML for the corridor (as a string).
/// </summary>
public string GetXml(IObjectTracker objectSpace)
{
XmlDocument irdDocument = new XmlDocument();
GetXml(objectSpace, irdDocument, irdDocument);
return irdDocument.OuterXml;
}

/// <summary>
/// Gets the xml for the end condition exception.
/// </summary>
internal void GetXml(IObjectTracker objectSpace, XmlDocument irdDocument, System.Xml.XmlNode parentNode)
{
// Nothing is written when the partial horizontal has no plan geometry or zero length, so the
// parent gets no element at all.
if (null != PartialHorizontal &&
    null != PartialHorizontal.PlanGeometry &&
    PartialHorizontal.PlanGeometry.Length > 0.0)
    {
    XmlElement exceptionElement = irdDocument.CreateElement("EndConditionException");
    parentNode.AppendChild(exceptionElement);

    if ((null != Value) && (Value.Length > 0))
        {
        this.SetXmlElement (exceptionElement);

        // These attributes are set after copying from Value, so the live property values overwrite
        // any stored in the XML.
        exceptionElement.SetAttribute ("type",          m_mode.Value.ToString());
        exceptionElement.SetAttribute ("backboneOnly",  m_bBackboneOnly.ToString());
        exceptionElement.SetAttribute ("description",   m_description);
        exceptionElement.SetAttribute ("enabled",       m_bEnabled.ToString());

        XmlNodeList nodeList;

        nodeList = exceptionElement.GetElementsByTagName("StartStation");

        if (0 < nodeList.Count)
            {
            // Station elements are only updated if the stored XML already has them; a Value
            // without them produces no station data.
            BaseCorridorRule.SetStationEle(nodeList[0] as XmlElement, BaseHorizontal, StartStation);
            }

        nodeList = exceptionElement.GetElementsByTagName("StopStation");

        if (0 < nodeList.Count)
            {
            BaseCorridorRule.SetStationEle(nodeList[0] as XmlElement, BaseHorizontal, StopStation);
            }

        // The written type attribute uses the combined backbone-only mode, while Mode keeps the
        // override-only form that the constructor sets up.
        if (m_bBackboneOnly)
            {
            switch (m_mode.Value)
                {
                case EndConditionExceptionsMode.OverrideLeft:
                    exceptionElement.SetAttribute ("type", EndConditionExceptionsMode.BackboneOnlyLeftSide.ToString());
                    break;

                case EndConditionExceptionsMode.OverrideRight:
                    exceptionElement.SetAttribute ("type", EndConditionExceptionsMode.BackboneOnlyRightSide.ToString());
                    break;

                default:
                    break;
                }
            }
        }
    else
        {
        exceptionElement.SetAttribute ("type",          m_mode.Value.ToString());
        exceptionElement.SetAttribute ("backboneOnly",  m_bBackboneOnly.ToString());
        exceptionElement.SetAttribute ("description",   m_description);
        exceptionElement.SetAttribute ("enabled",       m_bEnabled.ToString());
        
        // With no stored Value, the start and stop stations are written as new child elements in
        // the order start, then stop.
        XmlElement startStationElement = irdDocument.CreateElement("StartStation");
        exceptionElement.AppendChild(startStationElement);
        BaseCorridorRule.SetStationEle(startStationElement, BaseHorizontal, StartStation);

        XmlElement stopStationElement = irdDocument.CreateElement("StopStation");
        exceptionElement.AppendChild(stopStationElement);
        BaseCorridorRule.SetStationEle(stopStationElement, BaseHorizontal, StopStation);
        }
    }
}

internal override void DoNotInheritFromBaseCorridorElementInAnOutsideAssembly()
    {
    }
}
}
