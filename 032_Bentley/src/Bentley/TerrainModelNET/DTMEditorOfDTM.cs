namespace Bentley.TerrainModelNET
{
    public partial class DTMEditor
    {
        /// <summary> The editor of the DTM (the one DTM.GetTinEditor's callers are pointed to). </summary>
        public static DTMEditor GetDTMEditor(DTM dtm)
        {
            return new DTMEditor(dtm);
        }
    }
}
