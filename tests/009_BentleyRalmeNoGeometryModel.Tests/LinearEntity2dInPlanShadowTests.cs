using Bentley.RalmeNo.GeometryModel;
using Bentley.RalmeNo.Objects;
using Xunit;

namespace GeometryModel.Tests
{
    // Pruning a chain of shadows: the pruned shadow keeps its own direction, combined with the skipped shadows' flags.
    public class LinearEntity2dInPlanShadowTests
    {
        [Fact]
        public void PruningAReversedShadowOverAPlainShadowKeepsItReversed()
        {
            // A shadow made over a master, as the cell makes them; its own master is then left undefined (the chain's end).
            LinearEntity2dInPlanShadow skipped = new LinearEntity2dInPlanShadow(LinearEntity2dInPlanShadow.Create());
            skipped.MasterReferenceHolder = new ObjectHolder();
            LinearEntity2dInPlanShadow shadow = LinearEntity2dInPlanShadow.Create();
            shadow.MasterReferenceHolder = new ObjectHolder { ObjectReference = skipped };
            shadow.IsReversed = true;

            Assert.Equal(new[] { skipped }, shadow.Prune());
            Assert.True(shadow.IsReversed);
        }
    }
}
