/*
 * Lazily builds and caches the EC lightweight class for ImplicitDgnEntityBase, registered under
 * the name ElementTemplateBase with no base class and marked as an implicit base. The text style
 * and dimension style binders add this class as a base of their own classes.
 */
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Model.EC
{
    /// <summary>
    /// Implicit Dgn Entity Base EC binder
    /// </summary>
    public class ECImplicitDgnEntityBaseBinder
    {
        #region EC Schema handling

        private const string CLASS_ImplicitDgnEntityBase = "ElementTemplateBase";
        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // Create Model Light weight class
                    m_class = ModelLightweightClass.Create<ImplicitDgnEntityBase>(CLASS_ImplicitDgnEntityBase, null, () => ImplicitDgnEntityBase.Create());
                    m_class.SetClassIsImplicitBase();
                }
                return m_class;
            }
        }
        #endregion
    }
}
