// Stand-in for Autodesk.AutoCAD.DatabaseServices.MLeader: a multileader, one leader line from a point to its text.
// The text is kept as its contents, height and rotation (MTextContents, ... : stand-in only, so they are saved);
// MText gives it as an MText at the text location.
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class MLeader : Entity
    {
        private string mtextContents = "";
        private double mtextHeight = 0.2, mtextRotation, textHeight = 0.2, doglegLength = 0.36;
        private Point3d textLocation, firstVertex, lastVertex;
        private ContentType contentType = ContentType.MTextContent;
        private ObjectId mleaderStyle, textStyleId;
        private bool enableDogleg = true, enableFrameText, enableLanding = true;
        private TextAttachmentDirection textAttachmentDirection;
        private int leaders, leaderLines;

        public MLeader() { }

        public string MTextContents { get => mtextContents; set { RecordChange(); mtextContents = value ?? ""; } }
        public double MTextHeight { get => mtextHeight; set { RecordChange(); mtextHeight = value; } }
        public double MTextRotation { get => mtextRotation; set { RecordChange(); mtextRotation = value; } }

        [AutodeskHost.HostTransient]
        public MText MText
        {
            get => new MText { Contents = mtextContents, TextHeight = mtextHeight, Rotation = mtextRotation, Location = textLocation };
            set { RecordChange(); mtextContents = value?.Contents ?? ""; mtextHeight = value?.TextHeight ?? mtextHeight; mtextRotation = value?.Rotation ?? 0; }
        }

        public ContentType ContentType { get => contentType; set { RecordChange(); contentType = value; } }
        public ObjectId MLeaderStyle { get => mleaderStyle; set { RecordChange(); mleaderStyle = value; } }
        public ObjectId TextStyleId { get => textStyleId; set { RecordChange(); textStyleId = value; } }
        public double TextHeight { get => textHeight; set { RecordChange(); textHeight = value; } }
        public bool EnableDogleg { get => enableDogleg; set { RecordChange(); enableDogleg = value; } }
        public bool EnableFrameText { get => enableFrameText; set { RecordChange(); enableFrameText = value; } }
        public bool EnableLanding { get => enableLanding; set { RecordChange(); enableLanding = value; } }
        public double DoglegLength { get => doglegLength; set { RecordChange(); doglegLength = value; } }
        public TextAttachmentDirection TextAttachmentDirection { get => textAttachmentDirection; set { RecordChange(); textAttachmentDirection = value; } }
        public Point3d TextLocation { get => textLocation; set { RecordChange(); textLocation = value; } }
        /// <summary>The leader line's first and last points (stand-in only).</summary>
        public Point3d FirstVertex { get => firstVertex; set { RecordChange(); firstVertex = value; } }
        public Point3d LastVertex { get => lastVertex; set { RecordChange(); lastVertex = value; } }

        public int AddLeader() => leaders++;
        /// <summary>
        /// leaderIndex is ignored and the returned index counts leader lines across all leaders,
        /// whereas AutoCAD adds the line to the leader given.
        /// </summary>
        public int AddLeaderLine(int leaderIndex) => leaderLines++;
        /// <summary>
        /// The leader line index is ignored and each call replaces the one stored point
        /// (AddLastVertex and SetLastVertex likewise the last one), whereas AutoCAD adds the vertex
        /// to the given leader line.
        /// </summary>
        public void AddFirstVertex(int leaderLineIndex, Point3d point) => FirstVertex = point;
        public void AddLastVertex(int leaderLineIndex, Point3d point) => LastVertex = point;
        public void SetLastVertex(int leaderLineIndex, Point3d point) => LastVertex = point;

        public override void TransformBy(Matrix3d transform)
        {
            RecordChange();
            textLocation = textLocation.TransformBy(transform);
            firstVertex = firstVertex.TransformBy(transform);
            lastVertex = lastVertex.TransformBy(transform);
        }
    }
}
