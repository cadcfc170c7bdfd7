using System.Collections.Generic;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
{
/// <summary>
/// Static helpers for the point control type combo box, which pair each localized label with its
/// PointControlType.
/// </summary>
public class PointControlHelpers
{
/// <summary>
/// The List item displayed in the type combo box.
/// </summary>
public class ControlTypeListItem
{
/// <summary>
/// Constructor.
/// </summary>
///
public ControlTypeListItem(string name, PointControlType type)
{
m_name = name;
m_type = type;
}

/// <summary>
/// Name property.
/// </summary>
///
public string Name
{
get
{
return m_name;
}
}

/// <summary>
/// Type property.
/// </summary>
///
public PointControlType Type
{
get
{
return m_type;
}
}

private string             m_name;
private PointControlType   m_type;
}

/// <summary>
/// The type of the control type consists of list of elements managed in the Point controls.
/// </summary>
public const string CONTROL_TYPE_LinearGeometry             = "LinearGeometry";
/// <summary>
/// Each constant is used as a key for StringLocalizer, not as display text, so renaming one changes
/// which localized label is looked up.
/// </summary>
public const string CONTROL_TYPE_FeatureDefinition          = "FeatureDefinition";
public const string CONTROL_TYPE_CorridorFeature            = "CorridorFeature";
public const string CONTROL_TYPE_Superelevation             = "Superelevation";
public const string CONTROL_TYPE_ElevationDifference        = "ElevationDifference";
public const string CONTROL_TYPE_ElevationAndGrade          = "ElevationAndGrade";
public const string CONTROL_TYPE_Cant                       = "Cant";

/// <summary>
/// Build the list of the types.
/// </summary>
/// <param name="mode">
/// Control mode to specify Horizontal or Vertical.
/// </param>
/// <returns>
/// The built list of the available Control Type.
/// </returns>
public static List<ControlTypeListItem> BuildControlTypesList(PointControlMode mode)
{
// The first three types are offered in both modes, and the rest are offered only in Vertical mode,
// so the Horizontal list always has exactly three entries.
List<ControlTypeListItem> list = new List<ControlTypeListItem>();
ControlTypeListItem item;

item = new ControlTypeListItem(StringLocalizer.Instance.GetLocalizedString(CONTROL_TYPE_LinearGeometry), PointControlType.HVControlAlignment);
list.Add(item);
item = new ControlTypeListItem(StringLocalizer.Instance.GetLocalizedString(CONTROL_TYPE_FeatureDefinition), PointControlType.HVControlStyle);
list.Add(item);
item = new ControlTypeListItem(StringLocalizer.Instance.GetLocalizedString(CONTROL_TYPE_CorridorFeature), PointControlType.HVControlCorridorPoint);
list.Add(item);

if (mode == PointControlMode.Vertical)
{
item = new ControlTypeListItem(StringLocalizer.Instance.GetLocalizedString(CONTROL_TYPE_Superelevation), PointControlType.HVControlSuper);
list.Add(item);
item = new ControlTypeListItem(StringLocalizer.Instance.GetLocalizedString(CONTROL_TYPE_ElevationDifference), PointControlType.HVControlVerticalDifference);
list.Add(item);
item = new ControlTypeListItem(StringLocalizer.Instance.GetLocalizedString(CONTROL_TYPE_ElevationAndGrade), PointControlType.HVControlElevationGrade);
list.Add(item);
item = new ControlTypeListItem(StringLocalizer.Instance.GetLocalizedString(CONTROL_TYPE_Cant), PointControlType.HVControlCant);
list.Add(item);
}

return list;
}

/// <summary>
/// Gets the control type enum from a string.
/// </summary>
/// <param name="controlTypeString">
/// A control type string to be converted.
/// </param>
/// <returns>
/// Type of the point control.
/// </returns>
public static PointControlType GetControlTypeFromString(string controlTypeString)
{
    // Any string that matches no label, including null or a label from another language, falls
    // back to HVControlAlignment instead of failing.
    PointControlType pointControlType = PointControlType.HVControlAlignment;
        
    // Labels are compared against the current localization, so a label saved under a different UI
    // language will not match.
    if (controlTypeString == StringLocalizer.Instance.GetLocalizedString(CONTROL_TYPE_LinearGeometry))
        {
        pointControlType = PointControlType.HVControlAlignment;
        }
    else  if (controlTypeString == StringLocalizer.Instance.GetLocalizedString(CONTROL_TYPE_FeatureDefinition))
        {
        pointControlType = PointControlType.HVControlStyle;
        }
    else  if (controlTypeString == StringLocalizer.Instance.GetLocalizedString(CONTROL_TYPE_CorridorFeature))
        {
        pointControlType = PointControlType.HVControlCorridorPoint;
        }
    else  if (controlTypeString == StringLocalizer.Instance.GetLocalizedString(CONTROL_TYPE_Superelevation))
        {
        pointControlType = PointControlType.HVControlSuper;
        }
    else  if (controlTypeString == StringLocalizer.Instance.GetLocalizedString(CONTROL_TYPE_ElevationDifference))
        {
        pointControlType = PointControlType.HVControlVerticalDifference;
        }
    else  if (controlTypeString == StringLocalizer.Instance.GetLocalizedString(CONTROL_TYPE_ElevationAndGrade))
        {
        pointControlType = PointControlType.HVControlElevationGrade;
        }
    else  if (controlTypeString == StringLocalizer.Instance.GetLocalizedString(CONTROL_TYPE_Cant))
        {
        pointControlType = PointControlType.HVControlCant;
        }

    return pointControlType;
}
}
}
