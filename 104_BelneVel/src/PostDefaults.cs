/*
 * A default set of post choices (installation, mounting, state, sign type, option) plus a pay item
 * name and description.
 */
namespace SignsCommon
{
    public class PostDefaults
    {
        public string installation { get; set; }
        public string mounting { get; set; }
        public string state { get; set; }
        public string signtype { get; set; }
        public string option { get; set; }

        public string payitemname { get; set; }
        public string payitemdesc { get; set; }
    }
}
