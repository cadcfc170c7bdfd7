/*
 * Keeps the template settings of a mesh surface as named properties on an item-type extension. The
 * end-condition, name-override and overlay flags are stored as booleans, alongside the top and
 * bottom mesh flags and a classification list. GetFrom packs the values into a
 * TemplatePropertiesMesh. CopyFrom writes such a snapshot, taken directly or from another mesh's
 * extension found by GetTemplateProperties.
 */
using Bentley.RalmeNo.Model;
using Bentley.Civil.RoadwayDesigner;
using System.Collections.Generic;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
{
    public class MeshSurfaceEntityTemplateProperties : FeaturizedEntityExtension
    {
        /// <summary>
        /// These keys name the stored properties; changing one leaves values saved under the old
        /// name unread.
        /// </summary>
        private const string BottomMeshPropertyName = "BottomMesh";
        private const string TopMeshPropertyName = "TopMesh";
        private const string NameOverridePropertyName = "NameOverride";
        private const string EndConditionPropertyName = "EndCondition";
        private const string OverlayPropertyName = "Overlay";
        private const string ClassificationsName = "Classifications";

        public void CopyFrom(MeshSurfaceEntity mesh)
        {
            // Goes through a snapshot of the source mesh's extension, then writes it with the
            // overload below.
            CopyFrom(mesh.GetTemplateProperties().GetFrom());
        }

        public void CopyFrom(TemplatePropertiesMesh info)
        {
            // All six fields are written, so the whole template state is overwritten from the
            // snapshot.
            SetBooleanProperty(EndConditionPropertyName, info.EndCondition);
            SetBooleanProperty(NameOverridePropertyName, info.NameOverride);
            SetBooleanProperty(OverlayPropertyName, info.Overlay);
            TopMesh = info.TopMesh;
            BottomMesh = info.BottomMesh;
            Classifications = info.Classifications;
        }

        public TemplatePropertiesMesh GetFrom()
        {
            // A new snapshot per call, reading the same keys CopyFrom writes.
            TemplatePropertiesMesh info = new TemplatePropertiesMesh();
            info.EndCondition = GetBooleanProperty(EndConditionPropertyName);
            info.NameOverride = GetBooleanProperty(NameOverridePropertyName);
            info.Overlay = GetBooleanProperty(OverlayPropertyName);
            info.TopMesh = TopMesh;
            info.BottomMesh = BottomMesh;
            info.Classifications = Classifications;
            return info;
        }

        public bool TopMesh
        {
            get { return GetBooleanProperty(TopMeshPropertyName); }
            set { SetBooleanProperty(TopMeshPropertyName, value); }
        }

        public bool BottomMesh
        {
            get { return GetBooleanProperty(BottomMeshPropertyName); }
            set { SetBooleanProperty(BottomMeshPropertyName, value); }
        }

        public List<string> Classifications
        {
            // Stored as a string array under the Classifications key.
            get { return GetStringArray(ClassificationsName);  }
            set { SetStringArray(ClassificationsName, value); }
        }

        /// <summary>
        /// A read-only view of the same EndCondition key that CopyFrom sets and GetFrom reads.
        /// </summary>
        public bool IsEndCondition
        {
            get { return GetBooleanProperty(EndConditionPropertyName); }
        }
    }

    public static class MeshSurfaceEntityExension
    {
        public static MeshSurfaceEntityTemplateProperties GetTemplateProperties(this MeshSurfaceEntity entity)
        {
            // Finds the extension for the mesh by the fixed pair "Template" and
            // "MeshSurfaceEntityTemplateProperties".
            return entity.GetItemTypeExtension<MeshSurfaceEntityTemplateProperties>("Template", "MeshSurfaceEntityTemplateProperties");
        }
    }
}
