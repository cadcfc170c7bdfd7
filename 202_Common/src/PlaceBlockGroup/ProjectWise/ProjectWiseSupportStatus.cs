/*
 * Lists three states: initialized, uninitialized, or an error.
 */
using Bentley.DgnPlatformNET;

namespace PlaceBlockGroup.ProjectWise
{
    internal enum ProjectWiseSupportStatus
    {
        Initialized,
        Uninitialized,
        Error
    }
}
