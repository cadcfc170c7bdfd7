// Stand-in for Autodesk.AutoCAD.DatabaseServices.Xrecord: a dictionary entry holding a list of typed values.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Xrecord : DBObject
    {
        private ResultBuffer data;
        public ResultBuffer Data
        {
            get => data == null ? null : new ResultBuffer(data.AsArray());
            set { RecordChange(); data = value == null ? null : new ResultBuffer(System.Array.ConvertAll(value.AsArray(), Kept)); }
        }

        /// <summary>A handle value left null is kept (and read back) as empty text.</summary>
        private static TypedValue Kept(TypedValue v) =>
            v.Value == null && (v.TypeCode == (short)DxfCode.Handle || v.TypeCode == 1005) ? new TypedValue(v.TypeCode, "") : v;
    }
}
