/*
 * An object set that can be filled from elements, from a polygon in a viewport or from selection
 * criteria. It can then be highlighted, changed through an IModifyObject, and read by index as
 * linear geometry or as a display path. Both Add methods take an OnObjectHitDelegate and a
 * userArgs object.
 */
using Bentley.RalmeNo.Graphics;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.CadSystem
{
    public interface IObjectAgenda : IObjectSet
    {
        void Insert( Bentley.DgnPlatformNET.Elements.Element element );
        void Hilite();
        void ClearHilite();
        
        void ModifyAgenda( IModifyObject op, bool redraw );

        RalmeNo.LinearGeometry.LinearElement GetEntryGeometry( int index );
        
        IDisplayPath GetDisplayPath( int index );


        void AddFromPolygon(IViewport viewport, DPoint3d[] polygon, bool overlap, bool outside, OnObjectHitDelegate hitDelegate, object userArgs);
        void AddFromSelection(ObjectSelectionCriteria criteria, OnObjectHitDelegate hitDelegate, object userArgs);
    }
}
