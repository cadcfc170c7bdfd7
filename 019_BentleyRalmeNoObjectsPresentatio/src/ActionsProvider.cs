namespace Bentley.RalmeNo.Objects.Presentation
{
    #region Using

    using Bentley.RalmeNo.ResourceManager;
    using Bentley.RalmeNo.CadSystem;
    using Bentley.ECObjects.Instance;
    using System.Collections.Generic;

    #endregion

    /// <summary>
    /// The actions provider class.
    /// </summary>
    public abstract class ActionsProvider
    {
        /// <summary>
        /// Return the specific actions for the specified ECInstance.
        /// </summary>
        /// <param name="inPlaceActionList">List of returned actions</param>
        /// <param name="objectSpace">Object space</param>
        /// <param name="ecKey">EC instance key</param>
        public virtual void GetInPlaceActionList(List<InPlaceAction> inPlaceActionList, IObjectSpace objectSpace , ObjectKey ecKey)
        {
        }

        /// <summary>
        /// Return the specific actions for the specified ECInstance.
        /// </summary>
        /// <param name="inPlaceActionList">List of returned actions</param>
        /// <param name="objectSpace">Object space</param>
        /// <param name="objectKeyHolder">IObjectKeyHolder, holds ECInstance key</param>
        public virtual void GetInPlaceActionList(List<InPlaceAction> inPlaceActionList, IObjectSpace objectSpace, IViewLocatedObjectKeyHolder objectKeyHolder)
        {
            // By default the view rotation is ignored and only the key is passed on; derived
            // providers override this to use it.
            GetInPlaceActionList(inPlaceActionList, objectSpace, objectKeyHolder.KeyForObjectHandler);
        }
    }
}
