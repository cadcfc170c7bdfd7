namespace PELTELIN.CADD.Common.CADDCommon
{
    /// <summary>
    /// The shared CADD user settings. 190_MSGeotechnicalTools names this class in a using alias
    /// (CADD) that none of its code reads, so it holds no members.
    /// </summary>
    public class CADDCommonUserSettings
    {
    }
}
