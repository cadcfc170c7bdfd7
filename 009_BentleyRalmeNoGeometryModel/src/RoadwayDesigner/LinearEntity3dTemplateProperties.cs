/*
 * Stores the template settings of a 3d linear entity as named properties on an item-type
 * extension. Three settings are read and written through string and boolean properties, and the
 * two mesh flags and the classification list go through their own properties. GetFrom packs the
 * current values into a TemplatePropertiesLinear3D. CopyFrom writes such a snapshot, either given
 * directly or read from another entity's extension obtained through GetTemplateProperties.
 */
using Bentley.RalmeNo.Model;
using System.Collections.Generic;
using Bentley.Civil.RoadwayDesigner;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
{
    public class LinearEntity3dTemplateProperties : FeaturizedEntityExtension
    {
        /// <summary>
        /// These strings are the stored property keys; renaming one makes existing values under the
        /// old key unreachable.
        /// </summary>
        private const string AlternateSurfacePropertyName = "AlternateSurface";
        private const string BottomMeshPropertyName = "BottomMesh";
        private const string TopMeshPropertyName = "TopMesh";
        private const string NameOverridePropertyName = "NameOverride";
        private const string SuperElevationPropertyName = "SuperElevation";
        private const string ClassificationsName = "Classifications";

        public void CopyFrom(LinearEntity3d l3d)
        {
            // Reads the other entity's extension as a snapshot first, then writes that snapshot
            // through the overload below.
            CopyFrom(l3d.GetTemplateProperties().GetFrom());
        }

        public void CopyFrom(TemplatePropertiesLinear3D info)
        {
            // Every field of the snapshot is written, so CopyFrom replaces all six settings, not
            // just the ones that differ.
            SetStringProperty(AlternateSurfacePropertyName, info.AlternateSurface);
            SetBooleanProperty(NameOverridePropertyName, info.NameOverride);
            SetBooleanProperty(SuperElevationPropertyName, info.Superelevation);
            TopMesh = info.TopMesh;
            BottomMesh = info.BottomMesh;
            Classifications = info.Classifications;
        }

        public TemplatePropertiesLinear3D GetFrom()
        {
            // Builds a fresh snapshot each call. It reads the same keys that CopyFrom writes, so
            // GetFrom followed by CopyFrom carries all six settings across.
            TemplatePropertiesLinear3D info = new TemplatePropertiesLinear3D();
            info.AlternateSurface = GetStringProperty(AlternateSurfacePropertyName);
            info.NameOverride = GetBooleanProperty(NameOverridePropertyName);
            info.Superelevation = GetBooleanProperty(SuperElevationPropertyName);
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
            // Classifications are kept as a string array under their own key instead of a single
            // string or boolean property.
            get { return GetStringArray(ClassificationsName); }
            set { SetStringArray(ClassificationsName, value); }
        }
    }

    public static class LinearEntity3dExension
    {
        public static LinearEntity3dTemplateProperties GetTemplateProperties(this LinearEntity3d entity)
        {
            // Looks up the extension for the entity by the fixed pair "Template" and
            // "LinearEntity3dTemplateProperties".
            return entity.GetItemTypeExtension<LinearEntity3dTemplateProperties>("Template", "LinearEntity3dTemplateProperties");
        }
    }
}
