/*
 * Builds, on first read, an abstract lightweight EC class named BaseProfilePointEntityRule, tied
 * to the BaseProfilePointEntityRule type through CreateAbstract and made from
 * ECBasePnt2dHorizontalRuleBinder.Class, then caches it in a static field that the Class getter
 * returns.
 */
using System;

using Bentley.Collections;
using Bentley.ECObjects;
using Bentley.ECObjects.Exceptions;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Rules;
using Bentley.DgnPlatformNET;
using Bentley.GeometryNET;
using Bentley.GeometryNET.Exceptions;
using Bentley.RalmeNo.GeometryModel.EC;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Model.Helpers;
using Bentley.RalmeNo.Objects.Helpers;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    public class ECBaseProfilePointEntityRuleBinder
    {
        private const String CLASS_BaseProfilePointEntityRule = "BaseProfilePointEntityRule";

        private static ModelLightweightClass m_class;
        
        public static ModelLightweightClass Class
        {
            get
            {
                // Built once and kept in m_class. Reading ECBasePnt2dHorizontalRuleBinder.Class
                // here runs that binder's getter first.
                if( null == m_class )
                {
                    m_class = ModelLightweightClass.CreateAbstract<BaseProfilePointEntityRule> (CLASS_BaseProfilePointEntityRule, 
                        ECBasePnt2dHorizontalRuleBinder.Class
                        );
                }
                return m_class;
            }
        }

    }
}
