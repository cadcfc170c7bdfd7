/*
 * Describes a terrain feature source: a settable long UserTag, a UserTagRange, icon and source
 * names, error and report helpers, and two behaviour flags.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public interface IDTMSource
    {
        long UserTag { get; set; }

        DTMFeatureUserTagRange UserTagRange { get; }

        string IconName { get; }

        string SourceName { get; }

        DTMEntityErrorAdapter GetDTMEntityErrorAdapter();

        DTMEntityReportHelper GetDTMEntityReportHelper();

        bool DisableConflictResolution { get; }

        bool AllowManualEdit { get; }
    }
}
