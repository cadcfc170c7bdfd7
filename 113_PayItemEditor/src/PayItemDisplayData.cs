namespace PayItemEditor
{
    /// <summary>
    /// One pay item as the editor's grid shows it (its columns bind to these names). The id is the 10-character key
    /// the editor builds from its three boxes.
    /// </summary>
    public class PayItemDisplayData
    {
        public string PayItemId { get; set; } = string.Empty;
        public string PayItemDescription { get; set; } = string.Empty;
        public string GroupId { get; set; } = string.Empty;
        public string UnitOfMeasure { get; set; } = string.Empty;
        public string ComputeMethod { get; set; } = string.Empty;
        public string ComputeMethod3D { get; set; } = string.Empty;
        public string ComputeMethodDescription { get; set; } = string.Empty;
    }
}
