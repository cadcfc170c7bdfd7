// UpdatePost: where a placed post stands (declared nowhere in 099; written from PeltelinSigns' alignment update, which
// restations each post from the point GetPostPointOrigin gives): the origin of the post cell, in master units as
// PlacementGuide.GetStation takes it.
using Bentley.GeometryNET;
using Element = Bentley.DgnPlatformNET.Elements.Element;

namespace BraviLia
{
    internal static class UpdatePost
    {
        public static DPoint3d GetPostPointOrigin(Element element)
        {
            var post = ElementUtility.GetElementByID64((long)element.ElementId);
            if (post == null || !post.IsCellElement())
                return DPoint3d.Zero;
            var origin = post.AsCellElement().Origin;
            return new DPoint3d(origin.X, origin.Y, origin.Z);
        }
    }
}
