// Stand-in for Autodesk.AutoCAD.DatabaseServices.Xrecord: a dictionary entry holding a list of typed values.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Xrecord : DBObject
    {
        private ResultBuffer data;
        public ResultBuffer Data
        {
            get => data == null ? null : new ResultBuffer(data.AsArray());
            set { RecordChange(); data = value == null ? null : new ResultBuffer(value.AsArray()); }
        }
    }
}
