/*
 * Holds a line style's name and description as settable properties.
 */
namespace PELTELIN.CADD.Standards.Core.Domain
{
    public class MsLineStyleData
    {
        public virtual string LineStyleName { get; set; }
        public virtual string Description { get; set; }
    }
}
