using ItemTypesTools;
using Xunit;

namespace ItemTypesTools.Tests
{
    /// <summary>ElementData's defaults and its shallow Clone.</summary>
    public class ElementDataTests
    {
        [Fact]
        public void Clone_SharesPointListAndProperties_CopiesValues()
        {
            ElementData data = new ElementData();
            Assert.Equal(ShapeGeometryType.None, data.GeometryType);
            Assert.Empty(data.PointList);
            Assert.NotNull(data.ItemProperties);

            ElementData copy = data.Clone();
            copy.PointList.Add(new Bentley.GeometryNET.DPoint3d());
            copy.ItemProperties["Name"] = "A";

            Assert.Single(data.PointList);
            Assert.Same(data.ItemProperties, copy.ItemProperties);
            Assert.NotSame(data, copy);
        }
    }
}
