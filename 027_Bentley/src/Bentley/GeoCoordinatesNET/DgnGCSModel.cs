namespace Bentley.GeoCoordinatesNET {
  using System;

  public partial class DgnGCS {
    // The coordinate system of the model; null when it has none.
    public static unsafe DgnGCS FromModel(Bentley.DgnPlatform.DgnModelRef* modelRef, bool primaryCoordSys) {
      Bentley.GeoCoordinates.DgnGCS* native = global::Module1.DgnGCSFromModel(modelRef, primaryCoordSys);
      if (null == native)
        return null;
      return new DgnGCS(new IntPtr(native));
    }
  }
}
