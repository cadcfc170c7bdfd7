// Stand-in for Autodesk.AutoCAD.PlottingServices.MatchingPolicy.
namespace Autodesk.AutoCAD.PlottingServices
{
    public enum MatchingPolicy { MatchDisabled = 1, MatchEnabled = 2, MatchEnabledCustom = 3, MatchEnabledTmpCustom = 4 }
}
