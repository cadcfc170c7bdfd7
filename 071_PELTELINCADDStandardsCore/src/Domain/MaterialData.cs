/*
 * Holds a material's name and description as settable properties.
 */
namespace PELTELIN.CADD.Standards.Core.Domain
{
    public class MaterialData
    {
        public virtual string MaterialName { get; set; }
        public virtual string Description { get; set; }
    }
}
