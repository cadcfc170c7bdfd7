/*
 * Describes one post type. SignPost.Option takes the first PostDef whose Installation, Mounting,
 * State, SignType and Option all equal the post's own, then copies its BlockName; a post with no
 * match gets an empty block name.
 */
namespace SignsCommon
{
    public class PostDef
    {
        public string PayItem { get; set; }
        public string PayName { get; set; }
        public string Option { get; set; }
        public string BlockName { get; set; }
        public string SignType { get; set; }
        public string Feature { get; set; }
        public string State { get; set; }
        public string Mounting { get; set; }
        public string Installation { get; set; }
        public int AreaMin { get; set; }
        public int AreaMax { get; set; }
        public int WidthMin { get; set; }
        public int WidthMax { get; set; }
        public string AreaMinType { get; set; }
        public string AreaMaxType { get; set; }
        public string WidthMinType { get; set; }
        public string WidthMaxType { get; set; }
        public string LengthCode { get; set; }
        public string AreaCode { get; set; }
    }
}
