using System;
using Bentley.ECObjects.Lightweight;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.Model.EC
  {
  /// <summary>
  /// Binder class implementing EC Object Parameter
  /// </summary>
  public class ECParameterBinder
    {
    /// <summary>
    /// Binder class
    /// </summary>
    private static ModelLightweightClass        m_class;
    private const string                CLASS_Parameter       = "Parameter";


    /// <summary>
    /// Binder class
    /// </summary>
    static public ModelLightweightClass       Class
      {
      get
        {
        if (m_class == null)
          {
          // create new abstract class Parameter which inherits from base class Entity
          m_class = ModelLightweightClass.CreateAbstract<Parameter>(CLASS_Parameter, ECClassBinder<ECEntityBinder>.Class);

          // Only the copy delegate is supplied; the other two dirty-checking slots stay null.
          m_class.SetDirtyCheckingDelegates (null, CopyContent, null);
          }
        return m_class;
        }
      }
    /// <summary>
    /// Copies just LastModified from source to target, and goes through SetLastModified as the
    /// other binders do.
    /// </summary>
    private static void   CopyContent (object targetObject, object sourceObject)
      {
      Double    lastModifiedValue  = (sourceObject as Parameter).LastModified;
      (targetObject as Parameter).SetLastModified (lastModifiedValue);
      }
    }
  }
