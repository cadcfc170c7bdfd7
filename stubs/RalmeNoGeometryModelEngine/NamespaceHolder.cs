// Stand-in: namespace marker for the engine layer the geometry model imports and no part declares.
namespace Bentley.RalmeNo.Objects.Data { internal static class NamespaceHolder { } }
