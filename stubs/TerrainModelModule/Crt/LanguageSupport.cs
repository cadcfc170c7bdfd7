// Stand-in for the C++ runtime start-up's CrtImplementationDetails.LanguageSupport: an opaque native record the module
// class's start-up steps point at.
namespace CrtImplementationDetails
{
    public struct LanguageSupport
    {
    }
}
