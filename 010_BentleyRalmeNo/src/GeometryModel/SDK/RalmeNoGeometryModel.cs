/*
 * Defines the public abstract shapes of road template points, vertices and libraries, and sends
 * each of their static methods to one factory object held by the internal
 * TemplateDefinitionFactory. A caller invokes a static method such as TemplatePoint.Create or
 * TemplateLibrary.Load. That method fetches the factory through GetInstance and forwards its
 * arguments unchanged, and the factory returns a concrete subtype. The only shared state is the
 * single static factory reference, so a factory must be installed with SetFactory before any of
 * these static methods are used.
 */
using Bentley.RalmeNo.SDK;
using Bentley.RalmeNo.Model.DataAccess;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;
using System.Collections.Concurrent;
using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace Bentley.RalmeNo.GeometryModel.SDK
{
	/// <summary>
	/// A template point whose position and behaviour are exposed only through abstract members;
	/// instances come from Create, which hands construction to the installed factory.
	/// </summary>
	public abstract class TemplatePoint
	{
		#region Public Methods

		/// <summary>
		/// Passes all twelve arguments straight to TemplateDefinitionFactory.CreateTemplatePoint in
		/// the same order; nothing is checked here, so any validation or defaulting happens in the
		/// factory.
		/// </summary>
		public static TemplatePoint Create
		(
			string name,
			string featureName,
			string styleName,
			bool includeInSubgrade,
			double x,
			double y,
			int superelevationFlag,
			string styleConstraintName,
			string styleConstraintMode,
			double styleConstraintRange,
			TemplatePointConstraint constraint1,
			TemplatePointConstraint constraint2)
		{
			return TemplateDefinitionFactory.GetInstance().CreateTemplatePoint
				(
					name,
					featureName,
					styleName,
					includeInSubgrade,
					x,
					y,
					superelevationFlag,
					styleConstraintName,
					styleConstraintMode,
					styleConstraintRange,
					constraint1,
					constraint2
				);
		}

		#endregion //Public Methods

		#region Public Properties

		public abstract string Name { get; set; }
		public abstract string FeatureName { get; set; }
		public abstract string StyleName { get; set; }
		public abstract string StyleConstraintName { get; set; }
		public abstract string StyleConstraintMode { get; set; }
		public abstract double StyleConstraintRange { get; set; }
		public abstract double X { get; set; }
		public abstract double Y { get; set; }
		public abstract bool IncludeInSubgrade { get; set; }
		public abstract int SuperelvationFlag { get; set; }

		/// <summary>
		/// The two constraints have no setter on this type, so callers supply them only through
		/// Create.
		/// </summary>
		public abstract TemplatePointConstraint Constraint1 { get; }
		public abstract TemplatePointConstraint Constraint2 { get; }

		public abstract bool IsOneConstraintHorizontal { get; }
		public abstract bool IsOneConstraintVertical { get; }
		public abstract bool IsOneConstraintSlope { get; }
		public abstract bool IsOriginPoint { get; }
		public abstract double HorizontalOffset { get; }
		public abstract double VerticalOffset { get; }
		public abstract double Slope { get; }
		public abstract bool IsHorizontalStyleConstraint { get; }
		public abstract bool IsParentBaseline { get; }
		public abstract string HorizontalParent { get; }
		public abstract string VerticalParent { get; }
		public abstract string SlopeParent { get; }
		public abstract bool IsTopPoint { get; set; }
		public abstract int ControlledByParametric { get; set; }
		public abstract bool YByExternalControl { get; set; }
		public abstract bool XByExternalControl { get; set; }
		public abstract double TransitionY { get; set; }
		public abstract double TransitionX { get; set; }
		public abstract bool IsPartOfBackbone { get; }
		public abstract string SubgradeName { get; set; }
		public abstract string StylePath { get; set; }
		public abstract bool DoNotConstruct { get; set; }
		public abstract bool SeekIntersection { get; set; }
		public abstract bool PlacePointAtIntersection { get; set; }
		public abstract bool InfinteWidth { get; set; }

		#endregion //Public Properties
	}

	/// <summary>
	/// A template vertex tied to a TemplatePoint and a tangent length, optionally with a second
	/// point as ArcPoint.
	/// </summary>
	public abstract class TemplateVertex
	{
		#region Public Methods

		/// <summary>
		/// This overload also passes an arc point; both overloads forward to the matching
		/// CreateTemplateVertex overload on the factory.
		/// </summary>
		public static TemplateVertex Create
		(
			TemplatePoint point,
			double tangentLength,
			TemplatePoint arcPoint
		)
		{
			return TemplateDefinitionFactory.GetInstance().CreateTemplateVertex(point, tangentLength, arcPoint);
		}

		/// <summary>
		/// Without an arc point, the factory's two-argument CreateTemplateVertex decides what
		/// ArcPoint holds afterwards.
		/// </summary>
		public static TemplateVertex Create
		(
			TemplatePoint point,
			double tangentLength
		)
		{
			return TemplateDefinitionFactory.GetInstance().CreateTemplateVertex(point, tangentLength);
		}

		#endregion //Public Methods

		#region Public Properties

		public abstract string Name { get; }

		public abstract string ArcPointName { get; }

		public abstract TemplatePoint VertexPoint { get; set; }

		public abstract TemplatePoint ArcPoint { get; set; }

		#endregion //Public Properties
	}

	/// <summary>
	/// A loaded template library; the static Load overloads obtain one by delegating to the
	/// factory's LoadTemplateLibrary.
	/// </summary>
	public abstract class TemplateLibrary
	{
		#region Public Methods

		public static string GetDefaultTemplateLibraryPath()
		{
			return TemplateDefinitionFactory.GetInstance().GetDefaultTemplateLibraryPath();
		}

		/// <summary>
		/// The two-argument overload also passes a template path to the factory; the overload below
		/// passes only the library path.
		/// </summary>
		public static TemplateLibrary Load(string strLibraryPath, string strTemplatePath)
		{
			return TemplateDefinitionFactory.GetInstance().LoadTemplateLibrary(strLibraryPath, strTemplatePath);
		}

		public static TemplateLibrary Load(string strLibraryPath)
		{
			return TemplateDefinitionFactory.GetInstance().LoadTemplateLibrary(strLibraryPath);
		}

		/// <summary>
		/// Both lookups take a path string; what they return when nothing matches is left to the
		/// implementing subclass.
		/// </summary>
		public abstract TemplateDefinition FindTemplateByPath(string selectTemplatePath);
		public abstract Category FindCategoryByPath(string selectTemplatePath);

		#endregion //Public Methods

		#region Public Properties

		public abstract Category RootCategory { get; }
		public abstract string LibraryPath { get; }
		public abstract TemplateDefinition ActiveTemplate { get; }
		public abstract bool IsImperialUnits { get; }

		#endregion //Public Properties
	}

	/// <summary>
	/// Internal factory holding a single static instance; every static method on the public
	/// template types goes through GetInstance, so swapping the instance with SetFactory changes
	/// what all of them produce.
	/// </summary>
	abstract class TemplateDefinitionFactory
	{
		/// <summary>
		/// Shared by all callers; it starts out null and holds whatever SetFactory stored last.
		/// </summary>
		private static TemplateDefinitionFactory s_instance;

		/// <summary>
		/// Overwrites any earlier factory without checks, so the last call wins; passing null
		/// clears it.
		/// </summary>
		public static void SetFactory(TemplateDefinitionFactory inst)
		{
			s_instance = inst;
		}

		/// <summary>
		/// Runs CivilSDK.Initialize on every call before reading the field, then returns the stored
		/// factory. If SetFactory was never called, the result is null and the forwarding static
		/// methods throw NullReferenceException.
		/// </summary>
		public static TemplateDefinitionFactory GetInstance()
		{
			CivilSDK.Initialize();
			return s_instance;
		}

		public abstract EndConditionTarget CreateEndConditionTarget
		(
			string targetName,
			double horzOffset,
			double vertOffset,
			int maximumBenchSteps,
			double benchDatum,
			double benchStep,
			double slopeRoundingLength,
			int priority,
			EndConditionTargetType targetType,
			bool useBenching,
			EndConditionDatumType datumType
		);

		public abstract TemplateComponent CreateTemplateComponent
		(
			string name,
			string material,
			TemplateComponentType type,
			bool closed,
			string displayExpression,
			string parentComponent
		);

		/// <summary>
		/// This overload takes a second parent name; the overload below takes only one parent.
		/// </summary>
		public abstract TemplatePointConstraint CreateTemplatePointConstraint
		(
			ConstraintType type,
			double value,
			string parentName,
			string parentName2
		);

		public abstract TemplatePointConstraint CreateTemplatePointConstraint
		(
			ConstraintType type,
			double value,
			string parentName
		);

		public abstract TemplatePoint CreateTemplatePoint
		(
			string name,
			string featureName,
			string styleName,
			bool includeInSubgrade,
			double x,
			double y,
			int superelevationFlag,
			string styleConstraintName,
			string styleConstraintMode,
			double styleConstraintRange,
			TemplatePointConstraint constraint1,
			TemplatePointConstraint constraint2
		);

		public abstract TemplateVertex CreateTemplateVertex
		(
			TemplatePoint point,
			double tangentLength,
			TemplatePoint arcPoint
		);

		public abstract TemplateVertex CreateTemplateVertex
		(
			TemplatePoint point,
			double tangentLength
		);

		public abstract TemplateDefinition CreateTemplateDefinition
		(
			string name
		);

		/// <summary>
		/// Three XML entry points: one takes a parsed XmlNode with an explicit unit flag, and the
		/// other two take an XML string with or without the unit flag.
		/// </summary>
		public abstract TemplateDefinition CreateTemplateDefinitionFromXml(System.Xml.XmlNode xmlNode, bool isImperialUnits);

		public abstract TemplateDefinition CreateTemplateDefinitionFromXml(string xmlFragment);

		public abstract TemplateDefinition CreateTemplateDefinitionFromXml(string xmlFragment, bool isImperialUnits);

		public abstract string GetDefaultTemplateLibraryPath();

		public abstract TemplateLibrary LoadTemplateLibrary(string strLibraryPath, string strTemplatePath);
		public abstract TemplateLibrary LoadTemplateLibrary(string strLibraryPath);
	}
}
