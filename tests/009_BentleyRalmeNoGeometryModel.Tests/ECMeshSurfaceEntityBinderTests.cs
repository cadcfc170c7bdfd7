using System;
using Bentley.GeometryNET;
using Bentley.RalmeNo;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.GeometryModel;
using Bentley.RalmeNo.GeometryModel.EC;
using Bentley.RalmeNo.Model;
using Xunit;

namespace GeometryModel.Tests
{
    // The civil model's load is not made to run twice at once, so these cases run apart from the other classes.
    [CollectionDefinition("mesh surface entity binder", DisableParallelization = true)]
    public class MeshSurfaceEntityBinderCollection
    {
    }

    // A mesh surface entity over a closed mesh, read through its class.
    [Collection("mesh surface entity binder")]
    public class ECMeshSurfaceEntityBinderTests
    {
        public ECMeshSurfaceEntityBinderTests()
        {
            PlugInManager.Instance.LocatePlugInClassesInAssemblies(AppDomain.CurrentDomain.BaseDirectory, "Bentley.RalmeNo.*.dll");
            CivilModelLoader.GetInstance().Load(true);
        }

        [Fact]
        public void VolumeIsThatOfTheMesh()
        {
            // A closed 2 x 1 x 1 box, each face counter-clockwise seen from outside.
            PolyfaceHeader box = PolyfaceHeader.New();
            DPoint3d[] p = { new DPoint3d(0, 0, 0), new DPoint3d(2, 0, 0), new DPoint3d(2, 1, 0), new DPoint3d(0, 1, 0),
                new DPoint3d(0, 0, 1), new DPoint3d(2, 0, 1), new DPoint3d(2, 1, 1), new DPoint3d(0, 1, 1) };
            foreach (int[] face in new[] { new[] { 0, 3, 2, 1 }, new[] { 4, 5, 6, 7 }, new[] { 0, 1, 5, 4 },
                new[] { 3, 7, 6, 2 }, new[] { 0, 4, 7, 3 }, new[] { 1, 2, 6, 5 } })
                box.AddPolygon(Array.ConvertAll(face, i => p[i]));

            MeshSurfaceEntity entity = MeshSurfaceEntity.Create(new MeshElement(box));

            Assert.Equal(2.0, ECMeshSurfaceEntityBinder.Class.CreateInstance(entity)["MeshSurfaceEntity_Volume"].DoubleValue, 9);
        }
    }
}
