// Stand-in for the common part of the host's parameter classes (Autodesk.Civil.Runtime.ParamLong, ParamDouble,
// ...): a named value with its display name, description and access.
namespace Autodesk.Civil.Runtime
{
    public abstract class Param<T> : IParam
    {
        protected Param(string key, T value) { Key = key; Value = value; DisplayName = key; Description = ""; }

        public string Key { get; }
        public string DisplayName { get; set; }
        public string Description { get; set; }
        public ParamAccessType Access { get; set; }
        public T Value { get; set; }
        public object ValueObject => Value;
    }
}
