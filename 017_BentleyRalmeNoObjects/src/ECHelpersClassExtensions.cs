using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Objects
{
    /// <summary>
    /// ECHelpers' class helpers in the extension form the geometry model's binders and schema factories call them in
    /// (ecClass.SetPreviousClassName(...)); ECHelpers keeps the static form, which files importing it with using static
    /// call by its simple name.
    /// </summary>
    public static partial class ECHelpersClassExtensions
    {
        public static void SetPreviousClassName(this IECClass ecClass, string oldClassName, string oldSchemaFullName)
        {
            ECHelpers.SetPreviousClassName(ecClass, oldClassName, oldSchemaFullName);
        }
    }
}
