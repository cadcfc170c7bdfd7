using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.LinearGeometry;
using System.Collections.Generic;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel
	{
	/// <summary>
	/// Rule to generate a single Complex Polygon representing the underlying geometry from a combined set of LinearEntities.
	/// </summary>
	public class ComplexPolygonByPolygonUnionRule : BaseGeometricRule
		{
		/// <summary>
		/// The constant used to scale all Civil ComplexPolygon computations.  The base unit of 1.0 is assumed to be 1m therefore increasing precision with cm's, mm's, and um's.
		/// </summary>
		private const double UnitScaleFactor = 10000.0;

		/// <summary>
		/// Tags marking reference geometries.
		/// </summary>
		internal enum ReferenceTag
			{
			ReferencePolygon = 0x1, // LinearEntity
			}

		private enum TargetTags
			{
			TargetGeometry = 0x1// ComplexPolygon
			}

		/// <summary>
		/// Constructor to be used by every derived rule implementation.
		/// </summary>
		/// <returns>A newly created rule that is not yet Migrateable.</returns>
		protected ComplexPolygonByPolygonUnionRule() : base()
			{ }

		internal static ComplexPolygonByPolygonUnionRule Create()
			{ return new ComplexPolygonByPolygonUnionRule(); }

		/// <summary>
		/// Initializes a new instance of the <see cref="ComplexPolygonByPolygonUnionRule"/> class.
		/// </summary>
		/// <param name="civilModel">The civil model.</param>
		/// <param name="geometricSpace">The geometric space.</param>
		/// <param name="closedEntities">The closed entities.</param>
		public ComplexPolygonByPolygonUnionRule(CivilModel civilModel, PlanSpace geometricSpace, List<LinearEntity> closedEntities) : base(civilModel)
			{
			// Null entries are skipped. The closed check done in AddPolygonEntity is not applied
			// here.
			for (int i = 0; i < closedEntities.Count; i++)
				{
				if (closedEntities[i] != null)
					AddNotMandatoryReferenceEntity((uint)ReferenceTag.ReferencePolygon, closedEntities[i], false);
				}
			// The union is built from the references just added, so an empty list produces a
			// polygon with no elements.
			CreateComplexPolygon(geometricSpace);
			}

		/// <summary>
		/// Gets the polygon list which is used to build the union.
		/// </summary>
		public LinearEntity[] ReferencePolygonList
			{
			get
				{
				// Sized from ReferenceCount, which assumes every reference carries the
				// ReferencePolygon tag. A non-linear entity leaves a null slot.
				LinearEntity[] referenceList = new LinearEntity[ReferenceCount];
				int index = 0;
				foreach (Entity entity in GetReferencedEntities((uint)ReferenceTag.ReferencePolygon, EnhancedRule.InterestSelection.Existing, true))
					{
					referenceList[index++] = entity as LinearEntity;
					}
				return referenceList;
				}
			}

		/// <summary>
		/// Gets the complex polygon.
		/// </summary>
		/// <value>
		/// The target complex polygon.
		/// </value>
		public ComplexPolygon TargetComplexPolygon
			{
			get { return TargetEntity as ComplexPolygon; }
			}

		/// <summary>
		/// Check the integrity of the model at rule level, i.e. whether all needed references are unambiguously or at all defined.
		/// </summary>
		/// <remarks>
		/// This method can be invoked by a client to determine modelling errors within a rule.
		/// Overriders must not do anything, that would change any important state/property of the object.
		/// </remarks>
		protected override void CheckIntegrity(ModelIntegrityReport report)
			{
			if (ReferencePolygonList.Length == 0)
				{
				report.AddLog(true, this, " : ReferencePolygonList is empty.");
				}

			if (TargetComplexPolygon == null)
				{
				report.AddLog(true, this, " : Missing TargetSurfaceEntity.");
				}
			}

		/// <summary>
		/// Adds the polygon entity if the entity is closed, if not do not add the entity.
		/// </summary>
		/// <param name="entity">The LinearEntity.</param>
		public void AddPolygonEntity(LinearEntity entity)
			{
			if (entity != null && entity.PlanGeometry.IsClosed)
				AddNotMandatoryReferenceEntity((uint)ReferenceTag.ReferencePolygon, entity, false);
			}

		/// <summary>
		/// Removes the polygon entity.
		/// </summary>
		/// <param name="entity">The LinearEntity.</param>
		public void RemovePolygonEntity(LinearEntity entity)
			{
			RemoveReferenceEntity((uint)ReferenceTag.ReferencePolygon, entity);
			}

		/// <summary>
		/// Determines whether the rule contains the specified entity.
		/// </summary>
		/// <param name="entity">The entity.</param>
		/// <returns>
		///   <c>true</c> if the rule contains the specified entity; otherwise, <c>false</c>.
		/// </returns>
		public bool Contains(LinearEntity entity)
			{
			bool result = false;
			// ReferencePolygonList builds a new array on each access, so this loop queries the
			// references repeatedly. Matching is by reference equality.
			for (int i = 0; !result && i < ReferencePolygonList.Length; i++)
				{
				if (entity == ReferencePolygonList[i])
					{
					result = true;
					}
				}
			return result;
			}

		/// <summary>
		/// Recursively collect linestrings boundaries from a CurveVector.
		/// </summary>
		/// <param name="curves">The curves.</param>
		/// <param name="elementList">The element list.</param>
		private void RecursiveCollectLinestringsBoundaries(CurveVector curves, ICollection<LinearElement> elementList)
			{
			// Union and parity regions are recursed into. Any other vector becomes one element, so
			// holes and nested loops are flattened into separate elements.
			if (curves.IsUnionRegion || curves.IsParityRegion)
				{
				foreach (CurvePrimitive child in curves)
					{
					CurveVector childV = child.GetChildCurveVector();
					if (childV != null)
						RecursiveCollectLinestringsBoundaries(childV, elementList);
					}
				}
			else
				{
				LinearElement element = LinearElement.CreateFromCurveVector(curves);
				elementList.Add(element);
				}
			}

		/// <summary>
		/// Transforms the points by applying the unit scale factor.
		/// </summary>
		/// <param name="pts">The points.</param>
		/// <returns>Transformed points.</returns>
		private static DPoint3d[] TransformPoints(DPoint3d[] pts)
			{
			DPoint3d[] result = new DPoint3d[pts.Length];
			for (int i = 0; i < pts.Length; i++)
				{
				// Z is dropped here, so only plan X and Y take part in the union.
				result[i] = new DPoint3d(pts[i].X * UnitScaleFactor, pts[i].Y * UnitScaleFactor);
				}
			return result;
			}

		/// <summary>
		/// Creates linear elements which representing the polygon union.
		/// </summary>
		/// <returns>The list of polygon LinearElements.</returns>
		private List<LinearElement> CreatePolygonUnion()
			{
			List<List<DPoint3d>> loops = new List<List<DPoint3d>>();

			foreach (Entity singleEntity in GetReferencedEntities((uint)ReferenceTag.ReferencePolygon, EnhancedRule.InterestSelection.Existing, true))
				{
				List<DPoint3d> points = new List<DPoint3d>(TransformPoints((singleEntity as LinearEntity).PlanGeometry.StrokeByChord(Helpers.DefaultCurveStroking).GetVertices()));
				// Fewer than 3 vertices cannot bound an area, so such loops are left out of the
				// union.
				if (points.Count > 2)
					loops.Add(points);
				}

			loops = LinearElement.CollectOuterLoops(loops);

			//Create union of loops.
			CurveVector polygonUnion = new CurveVector(CurveVector.BoundaryType.UnionRegion);
			foreach (List<DPoint3d> loopPts in loops)
				{
				CurveVector loopcv = CurveVector.CreateLinear(loopPts, CurveVector.BoundaryType.Outer);
				polygonUnion.Add(CurvePrimitive.CreateChildCurveVectorSwapFromSource(loopcv));
				}

			// Undoes the scaling of 10000 applied in TransformPoints, returning to model units
			// before the elements are built.
			polygonUnion.Transform(DTransform3d.FromUniformScaleAndFixedPoint(DPoint3d.Zero, 0.0001));

			List<LinearElement> polygonUnionElements = new List<LinearElement>();
			RecursiveCollectLinestringsBoundaries(polygonUnion, polygonUnionElements);

			return polygonUnionElements;
			}

		/// <summary>
		/// Creates the complex polygon.
		/// </summary>
		/// <param name="geometricSpace">The geometric space.</param>
		private void CreateComplexPolygon(PlanSpace geometricSpace)
			{
			SetOwnedTargetEntity(new ComplexPolygon(geometricSpace, CreatePolygonUnion()));
			}

		/// <summary>
		/// Updates the complex polygon.
		/// </summary>
		private void UpdateComplexPolygon()
			{
			ComplexPolygon complex = TargetComplexPolygon;
			if (complex != null)
				{
				complex.Update(CreatePolygonUnion());
				}
			}

		/// <summary>
		/// Evaluate the target.
		/// </summary>
		/// <param name="objectSpace"></param>
		protected override void EvaluateTarget(IObjectTracker objectSpace)
			{
			// With no references left, the rule marks itself for deletion. The call assumes
			// objectSpace is not null, although the persist call below does check for null.
			if (ReferenceCount == 0)
				{
				//Delete complex polygon
				objectSpace.MarkForDeletion(this);
				}
			else
				{
				UpdateComplexPolygon();
				}

			if (null != objectSpace)
				objectSpace.PersistChanges(this);
			}
		/// <summary>
		/// Gets the target entity.
		/// </summary>
		/// <value>
		/// The target entity.
		/// </value>
		public override GeometricEntity TargetGeometricEntity
			{
			get { return TargetComplexPolygon; }
			}
		/// <summary>
		/// Gets the the target tag of the target surface entity.
		/// </summary>
		/// <value>
		/// This will always return 1
		/// </value>
		protected override uint TargetEntityTag {get {return (uint)TargetTags.TargetGeometry;}}
		}
	}
