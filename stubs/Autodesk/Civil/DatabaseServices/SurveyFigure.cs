// Stand-in for Autodesk.Civil.DatabaseServices.SurveyFigure: a survey figure (a feature line of the survey
// database); the parts only test an entity's class against it.
namespace Autodesk.Civil.DatabaseServices
{
    public class SurveyFigure : Entity
    {
    }
}
