// Stand-in for Autodesk.AutoCAD.DatabaseServices.MLeader.SetDogleg: the direction of a leader's dogleg (landing).
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class MLeader
    {
        /// <summary>Stand-in only: the dogleg direction last set (one for all leaders).</summary>
        public Vector3d DoglegDirection { get; set; }

        public void SetDogleg(int leaderIndex, Vector3d vector)
        {
            EnableDogleg = true;
            DoglegDirection = vector;
        }
    }
}
