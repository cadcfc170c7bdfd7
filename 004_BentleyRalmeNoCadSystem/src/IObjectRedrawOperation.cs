/*
 * Redraw callbacks that each receive a view context: an init hook, a per-object-key call that
 * returns a bool, a resymbolize hook and a completion hook.
 */
using Bentley.RalmeNo.Graphics;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.CadSystem
{
    public interface IObjectRedrawOperation
    {
        bool OnRedrawOperation( ObjectKey key, IViewContext context );
        void OnResymbolize( IViewContext viewContext );
        void OnRedrawComplete( IViewContext viewContext );
        void OnRedrawInit( IViewContext viewContext );
    }
}
