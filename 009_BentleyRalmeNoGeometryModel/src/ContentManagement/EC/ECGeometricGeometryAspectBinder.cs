/*
 * Binds the GeometricGeometryAspect model type to a lightweight EC class and resolves its six
 * element-template relationships to holder properties on the instance. DoCreateClass registers the
 * class as abstract under the class from ECGeometryAspectBinder, with the private
 * UnknownSubstitute supplying instances. SetupClass then attaches GetObjectHolder and
 * SetObjectHolder to that class. Both delegates pick a holder by comparing the relationship class
 * name against literals that match the GeometricGeometryAspect__ constants, and they act only when
 * the relation is traversed Forward. Any other name or direction yields null or leaves the
 * instance unchanged.
 */
using System;

using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;

using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.CadSystem.Interfaces;
using Bentley.RalmeNo.ContentManagementModel.EC;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement.EC
{
    /// <summary>
    /// Provides EC binding for <see cref="GeometricGeometryAspect"/>.
    /// </summary>
    public class ECGeometricGeometryAspectBinder : ECClassBinder<ECGeometricGeometryAspectBinder>
    {
        /// <summary>
        /// EC class name returned by ClassName. It is also the prefix of every relationship name
        /// matched below.
        /// </summary>
        private const string CLASS_GeometricGeometryAspect = "GeometricGeometryAspect";

        protected override string ClassName
        { 
            get { return CLASS_GeometricGeometryAspect; }
        }

        /// <summary>
        /// Sealed concrete subclass given to CreateAbstractClass as its instance factory.
        /// DomainClass returns null and GetDrawForEntity hands back two empty strings, so an
        /// instance of it maps to no domain type and supplies no draw names.
        /// </summary>
        private sealed class UnknownSubstitute : GeometricGeometryAspect
        {
            public override System.Type DomainClass { get { return null; } }

            internal UnknownSubstitute() { }

            internal static UnknownSubstitute Create() { return new UnknownSubstitute(); }

            protected override void GetDrawForEntity(Bentley.RalmeNo.Model.FeaturizedEntity entity, out String draw, out String xsCutDraw) { draw = String.Empty; xsCutDraw = String.Empty; }
        }

        /// <summary>
        /// Creates the class with ECGeometryAspectBinder's class as its parent and
        /// UnknownSubstitute.Create as the factory.
        /// </summary>
        protected override void DoCreateClass()
        {
            base.CreateAbstractClass<GeometricGeometryAspect, UnknownSubstitute>
            (
                ECClassBinder<ECGeometryAspectBinder>.Class,
                UnknownSubstitute.Create
            );
        }
        
        /// <summary>
        /// Installs this binder's two holder delegates on the lightweight class it is given.
        /// </summary>
        protected override void SetupClass(ModelLightweightClass lwClass)
        {
            lwClass.SetObjectHolderDelegates(new SetObjectHolderDelegate(SetObjectHolder), new GetObjectHolderDelegate(GetObjectHolder));
        }
        /// <summary>
        /// Example: the relation "GeometricGeometryAspect__PlanElementTemplate" traversed Forward
        /// returns instance.PlanElementTemplateHolder. The same relation traversed the other way,
        /// or any unmatched name, falls through to the null returned below. The cast runs only
        /// after a name has matched, and it throws InvalidCastException if instance is not a
        /// GeometricGeometryAspect.
        /// </summary>
        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            IObjectHolder objectHolder = null;
            String relName = relation.RelationshipClass.Name;
            
            if      ("GeometricGeometryAspect__DefaultElementTemplate"        == relName)   { if (relation.RelatedDirection == RelatedInstanceDirection.Forward)   return ((GeometricGeometryAspect)instance).DefaultElementTemplateHolder;       } 
            else if ("GeometricGeometryAspect__PlanElementTemplate"           == relName)   { if (relation.RelatedDirection == RelatedInstanceDirection.Forward)   return ((GeometricGeometryAspect)instance).PlanElementTemplateHolder;          } 
            else if ("GeometricGeometryAspect__ProfileElementTemplate"        == relName)   { if (relation.RelatedDirection == RelatedInstanceDirection.Forward)   return ((GeometricGeometryAspect)instance).ProfileElementTemplateHolder;       } 
            else if ("GeometricGeometryAspect__CrossSectionElementTemplate"   == relName)   { if (relation.RelatedDirection == RelatedInstanceDirection.Forward)   return ((GeometricGeometryAspect)instance).CrossSectionElementTemplateHolder;  } 
            else if ("GeometricGeometryAspect__ThreeDElementTemplate"         == relName)   { if (relation.RelatedDirection == RelatedInstanceDirection.Forward)   return ((GeometricGeometryAspect)instance).ThreeDElementTemplateHolder;        } 
            else if ("GeometricGeometryAspect__SchematicElementTemplate"      == relName)   { if (relation.RelatedDirection == RelatedInstanceDirection.Forward)   return ((GeometricGeometryAspect)instance).SchematicElementTemplateHolder;     } 

            return objectHolder;
        }  

         /// <summary>
         /// Mirrors GetObjectHolder. A matching name traversed Forward assigns holder, including a
         /// null holder, to the corresponding property; any other name or direction returns without
         /// touching the instance.
         /// </summary>
         private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            String relName = relation.RelationshipClass.Name;
            if      ("GeometricGeometryAspect__DefaultElementTemplate"        == relName)   { if (relation.RelatedDirection == RelatedInstanceDirection.Forward) ((GeometricGeometryAspect)instance).DefaultElementTemplateHolder       = holder;  }
            else if ("GeometricGeometryAspect__PlanElementTemplate"           == relName)   { if (relation.RelatedDirection == RelatedInstanceDirection.Forward) ((GeometricGeometryAspect)instance).PlanElementTemplateHolder          = holder;  } 
            else if ("GeometricGeometryAspect__ProfileElementTemplate"        == relName)   { if (relation.RelatedDirection == RelatedInstanceDirection.Forward) ((GeometricGeometryAspect)instance).ProfileElementTemplateHolder       = holder;  } 
            else if ("GeometricGeometryAspect__CrossSectionElementTemplate"   == relName)   { if (relation.RelatedDirection == RelatedInstanceDirection.Forward) ((GeometricGeometryAspect)instance).CrossSectionElementTemplateHolder  = holder;  }  
            else if ("GeometricGeometryAspect__ThreeDElementTemplate"         == relName)   { if (relation.RelatedDirection == RelatedInstanceDirection.Forward) ((GeometricGeometryAspect)instance).ThreeDElementTemplateHolder        = holder;  }  
            else if ("GeometricGeometryAspect__SchematicElementTemplate"      == relName)   { if (relation.RelatedDirection == RelatedInstanceDirection.Forward) ((GeometricGeometryAspect)instance).SchematicElementTemplateHolder     = holder;  }  
  
            return;
        }       
    }
}
