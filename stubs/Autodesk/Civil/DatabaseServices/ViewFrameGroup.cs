// Stand-in for Autodesk.Civil.DatabaseServices.ViewFrameGroup: a named (Name) group of view frames (sheets along an
// alignment) and the match lines between them, filed in model space; its frames and match lines are kept by id and
// saved with the drawing.
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.Civil.DatabaseServices
{
    public class ViewFrameGroup : Entity
    {
        private string viewFrames = "";
        private string matchLines = "";

        /// <summary>The view frames' handles (hex), separated by spaces.</summary>
        public string ViewFrameHandles { get => viewFrames; set { RecordChange(); viewFrames = value ?? ""; } }
        /// <summary>The match lines' handles (hex), separated by spaces.</summary>
        public string MatchLineHandles { get => matchLines; set { RecordChange(); matchLines = value ?? ""; } }

        /// <summary>Files a view frame in this group (how the stand-in's drawings are made).</summary>
        public void AddViewFrame(ObjectId id) { RecordChange(); viewFrames = (viewFrames + " " + id.Handle.Value.ToString("X")).Trim(); }
        /// <summary>Files a match line in this group (how the stand-in's drawings are made).</summary>
        public void AddMatchLine(ObjectId id) { RecordChange(); matchLines = (matchLines + " " + id.Handle.Value.ToString("X")).Trim(); }

        public ObjectIdCollection GetViewFrameIds() => Ids(viewFrames);
        public ObjectIdCollection GetMatchLineIds() => Ids(matchLines);

        private ObjectIdCollection Ids(string handles)
        {
            var ids = new ObjectIdCollection();
            foreach (var h in handles.Split(new[] { ' ' }, System.StringSplitOptions.RemoveEmptyEntries))
                if (Database != null && Database.TryGetObjectId(new Handle(System.Convert.ToInt64(h, 16)), out var id) && !id.IsErased) ids.Add(id);
            return ids;
        }
    }
}
