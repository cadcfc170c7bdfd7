// Stand-in for Autodesk.AutoCAD.DatabaseServices.Hatch: a filled area bounded by loops of other entities.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Hatch : Entity
    {
        private double area, patternScale = 1, patternSpace = 1;
        private string patternName = "";
        private HatchPatternType patternType;

        public Hatch() { }

        /// <summary>The area it fills; the stand-in's hatch keeps it as data of its own (it holds no loops).</summary>
        public double Area { get => area; set { RecordChange(); area = value; } }
        public double PatternScale { get => patternScale; set { RecordChange(); patternScale = value; } }
        public double PatternSpace { get => patternSpace; set { RecordChange(); patternSpace = value; } }
        public string PatternName => patternName;
        public HatchPatternType PatternType => patternType;

        public void SetHatchPattern(HatchPatternType patternType, string patternName)
        {
            RecordChange();
            this.patternType = patternType;
            this.patternName = patternName ?? "";
        }

        /// <summary>Recomputes the pattern lines; the stand-in draws none, so nothing changes.</summary>
        public void EvaluateHatch(bool underEstimateNumLines) { }

        public bool Associative { get; set; }
        public int NumberOfLoops => loops.Count;
        private readonly System.Collections.Generic.List<ObjectId> loops = new System.Collections.Generic.List<ObjectId>();

        /// <summary>Adds a loop of boundary curves: the first loop's area adds to the hatch's area, a later one (an island) takes away.</summary>
        public void AppendLoop(HatchLoopTypes loopType, ObjectIdCollection dbObjectIds)
        {
            double loopArea = 0;
            foreach (ObjectId id in dbObjectIds) if (id.Target is Curve c) loopArea += System.Math.Abs(c.Area);
            Area += loops.Count == 0 ? loopArea : -loopArea;
            foreach (ObjectId id in dbObjectIds) loops.Add(id);
        }
    }
}
