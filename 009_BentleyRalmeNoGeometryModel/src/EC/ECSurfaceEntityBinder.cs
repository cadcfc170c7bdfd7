using System;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Model.EC;

namespace Bentley.RalmeNo.GeometryModel.EC
{
	/// <summary>
	/// Binder for the SurfaceEntity ECClass.
	/// </summary>
	public class ECSurfaceEntityBinder : ECClassBinder<ECSurfaceEntityBinder>
	{
		#region Private constants

		private const string CLASS_SurfaceEntity = "SurfaceEntity";

		#endregion

		#region Private properties

		/// <summary>
		/// Gets the name of the class as defined in the relevant ECSchema.
		/// </summary>
		protected override string ClassName
		{
			get
			{
				return CLASS_SurfaceEntity;
			}
		}

		#endregion

		#region Overriden methods
		/// <summary>
		/// Create the class instance using a loaded ECClass.
		/// </summary>
		protected override void DoCreateClass()
		{
			// SurfaceEntity is abstract, so a substitute type is registered as its factory. It is
			// derived from the GeometricEntity class.
			CreateAbstractClass<SurfaceEntity, UnknownSubstitute> (ECGeometricEntityBinder.Class, UnknownSubstitute.Create);
		}

		/// <summary>
		/// Sets up the class instance after all ECClasses have been instantiated.
		/// </summary>
		protected override void SetupClass(ModelLightweightClass lwClass)
		{
		}
		#endregion

		#region Unknown subsitute for abstract class

		/// <summary>
		/// An unknown subsitute class for the abstract class.
		/// This class shouldn't get instantiated anyway.
		/// </summary>
		private sealed class UnknownSubstitute : SurfaceEntity
		{
			/// <summary>
			/// Constructor.
			/// </summary>
			internal UnknownSubstitute() : base (false)
			{ }
			
			/// <summary>
			/// Gets the serializable geometry element wrapped by the entity's proxy.
			/// </summary>
			public override SurfaceElement SurfaceElement
			{
				get { throw new System.NotImplementedException(); }
			}

			/// <summary>
			/// Gets the type of the ApplicationFeatureDefinition subclass registered to this GeometricEntity subclass.
			/// </summary>
			public override Type ApplicationFeatureDefinitionType
			{
				get { throw new System.NotImplementedException(); }
			}

			/// <summary>
			/// Create an instance of the entity.
			/// </summary>
			internal new static UnknownSubstitute Create()
			{
				return new UnknownSubstitute();
			}

			/// <summary>
			/// Creates a deep copy clone of the SurfaceEntity. Objects owned by the original object
			/// must be cloned. Objects NOT owned by the original object (e.g. Target, Reference
			/// or anything else) must not be cloned.
			/// Subclasses must always override this method.
			/// </summary>
			public override SurfaceEntity Clone()
			{
				// Returns null instead of a copy. Callers that clone through this type receive no
				// object.
				return null;
			}

			/// <summary>
			/// Gets the boundaries (= surface boundary sets) of a surface.
			/// </summary>
			/// <returns>The boundaries of the surface</returns>
			public override System.Collections.Generic.List<LinearEntity> GetBoundaries()
			{ 
				return null;
			}

			/// <summary>
			/// Apply a DTransform3d to the geometry. Subclasses must implement and call it
			/// appropiately as this is used to transform the element legs positions from grid to UORs
			/// and any user-defined transformations.
			/// </summary>
			public override void Transform(DTransform3d transform)
			{ 
			}

			/// <summary>
			/// Do not define an abstract member here; if this method could be made abstract, the whole point
			/// of this class would be defeated.
			/// </summary>
			internal override void DoNotInheritFromSurfaceEntityInAnOutsideAssembly()
			{
				// Required because the base declares it internally, which keeps SurfaceEntity from
				// being subclassed outside this assembly.
				throw new System.NotImplementedException();
			}

			/// <summary>
			/// Gets a surface clipper that can be used to incrementally determine surface
			/// elevations and slopes.
			/// </summary>
			/// <returns>A new surface clipper</returns>
			internal override IncrementalSurfaceClipper GetSurfaceClipper()
			{
				return null;
				}
		}
		#endregion
	}
}
