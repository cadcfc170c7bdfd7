/*
 * Callback contract with two methods: one receives a named linear feature with its
 * TemplatePropertiesLinear3D flags, and the other receives a surface feature with its mesh, start
 * and end stations as strings and TemplatePropertiesMesh flags. ActiveCorridor.Evaluate takes an
 * object of this interface.
 */
using System;
using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Geometry;

namespace Bentley.Civil.RoadwayDesigner
{
    public interface IRoadwayDesignerCallbacks
    {
        void SendFeature(String name, String style, LinearElement linearElement, int type, TemplatePropertiesLinear3D templateProperties);
        void SendSurfaceFeature(String name, String style, String description, String startStation, String endStation, TemplatePropertiesMesh templateProperties, MeshElement surfaceDataHolder, int type);
    }
}
