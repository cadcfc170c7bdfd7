/*
 * Wraps a native surface presentation: the constructor passes the pointer to GeometryPresentation
 * cast to its base type, and GetNativeP casts the stored m_native back down.
 */
namespace Bentley.RalmeNo.GeometryModel.SDK
  {
 public abstract class SurfaceGeometryPresentation : GeometryPresentation
   {

   internal unsafe Bentley.Cif.GeometryModel.SDK.SurfaceGeometryPresentation* GetNativeP()
     {
     return (Bentley.Cif.GeometryModel.SDK.SurfaceGeometryPresentation*)m_native;
     }
     
   internal unsafe SurfaceGeometryPresentation (Bentley.Cif.GeometryModel.SDK.SurfaceGeometryPresentation* native) :
       base((Bentley.Cif.GeometryModel.SDK.GeometryPresentation*) native)
     {
      }

   }
 }
