using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.Model.EC
{
    public partial class ECFeaturizedEntityBinder
    {
        /// <summary>
        /// Gives a featurized entity the values of the persistence bag it is loaded from (the derived binders of 009 load
        /// their entities' featurized part through it).
        /// </summary>
        public static void SetPersistentProxy(object obj, PersistenceBag proxy)
        {
            FeaturizedEntityPersistenceBag bag = proxy as FeaturizedEntityPersistenceBag;
            if (bag != null)
                bag.AssignTo((FeaturizedEntity)obj);
        }
    }
}
