/*
 * Callback contract for receiving named, styled overhead line structure components, each with a
 * linear element and a radius.
 */
using System;
using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.Civil.RoadwayDesigner
{
    public interface IOverheadLineStructureCallbacks
    {
        void SendStructureComponent(String name, String style, LinearElement linearElement ,double radius);
    }
}
