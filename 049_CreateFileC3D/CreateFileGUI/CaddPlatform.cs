namespace CreateFileGUI
{
    /// <summary>
    /// The CAD platform the dialog creates files for: AutoCAD (049: .dwg from the rule's template) or MicroStation
    /// (050 names it eMicroStation, 051 Microstation: .dgn from the rule's seed file).
    /// </summary>
    public enum CaddPlatform
    {
        AutoCAD,
        eMicroStation,
        Microstation
    }
}
