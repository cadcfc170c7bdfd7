namespace Rebar
{
    /// <summary>
    /// A row of an imported legacy file whose bar type the program does not support: the structure and unit
    /// it was read into, the file's line and its bar type. UnsupportedBarTypeForm lists them.
    /// </summary>
    public class UnsupportedBarType
    {
        public string Unit { get; set; }
        public string Subunit { get; set; }
        public string Card { get; set; }
        public string BarType { get; set; }
    }
}
