/*
 * Holds a line type's name and description as settable properties.
 */
namespace PELTELIN.CADD.Standards.Core.Domain
{
    public class C3DLineTypeData
    {
        public virtual string LineTypeName { get; set; }
        public virtual string Description { get; set; }
    }
}
