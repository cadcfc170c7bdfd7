/*
 * Makes the model behind a managed DgnModel the session's active model through the session
 * manager; a null model is passed on to the session manager as null.
 */
using Bentley.RalmeNo.Geometry;

namespace Bentley.RalmeNo.Dgn
{
    public class MstnElementScanner
    {
        #region Public static methods
        public static unsafe void SetActiveModel(Bentley.DgnPlatformNET.DgnModel model)
        {
            if (null == model)
                DgnNativeMethods.SwitchToModel(DgnNativeMethods.GetSessionManager(), null);
            else
                DgnNativeMethods.SwitchToModel(DgnNativeMethods.GetSessionManager(), (Bentley.DgnPlatform.DgnModel*)((Bentley.DgnPlatformNET.DgnModelRef)model).GetNative().ToPointer());
        }
        #endregion
    }
}
