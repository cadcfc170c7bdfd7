namespace Bentley.RalmeNo.GeometryModel
	{
	using Bentley.ECObjects.Instance;
	using Bentley.GeometryNET;
	using Bentley.RalmeNo.LinearGeometry;
	using System;
	using System.Collections.Generic;
	using System.Collections;
	
	/// <summary>
	/// A three-dimensional linear element, represented by a two-dimensional LinearElement geometry plus
	/// an elevation (Z) value for every point.
	/// </summary>
	public sealed class LinearEntity3d : LinearEntity, IDTMByElementRuleReferencedEntity
		{
		#region Private storage
		
			private Bentley.RalmeNo.Objects.IObjectHolder m_referenceLinearEntity2dInPlanHolder = new Bentley.RalmeNo.Objects.ObjectHolder();
			private System.Collections.IList m_dtmPropertiesLink = new System.Collections.ArrayList();

		
		#endregion

		#region Construction
			
		/// <summary>
		/// Initializes a new instance of the <see cref="LinearEntity3d"/> class with a specific geometry. A clone of the supplied geometry
        /// becomes the property of the LinearEntity3d object, and will be disposed when the LinearEntity3d object is disposed.
		/// </summary>
        /// <param name="linearGeometry">The linear geometry.</param>
        public LinearEntity3d(Bentley.RalmeNo.LinearGeometry.LinearElement linearGeometry)
            : base(true)
			{
            this.LinearElementProxy = new LightLinearElementHolder(linearGeometry.Clone());
			}

        /// <summary>
        /// Initializes a new instance of the <see cref="LinearEntity3d"/> class with a specific geometry.
        /// </summary>
        /// <param name="linearGeometry">The linear geometry.</param>
        /// <param name="takeGeometryOwnership">If <c>true</c> the new <see cref="LinearEntity3d"/> object
        /// takes ownership of <paramref name="linearGeometry"/>, otherwise a clone of the geometry is taken.</param>
        private LinearEntity3d(Bentley.RalmeNo.LinearGeometry.LinearElement linearGeometry, bool takeGeometryOwnership)
            : base(true)
            {
            this.LinearElementProxy = new LightLinearElementHolder(takeGeometryOwnership ? linearGeometry :
                                                                                           linearGeometry.Clone());
            }

		/// <summary>
		/// Initializes a new instance of the <see cref="LinearEntity3d"/> class.
		/// </summary>
		private LinearEntity3d()  : this(false)
			{
			}
			
			
			/// <summary>
			/// Creates a new instance of the class.
			/// </summary>
			/// <returns></returns>
			internal static LinearEntity3d Create()
                {
                return new LinearEntity3d();
                }
            
            /// <summary>
            /// Creates a new instance of the class with a specified geometry.
            /// </summary>
            /// <param name="linearGeometry">The LinearElement geometry for the LinearEntity3d.</param>
            /// <param name="takeGeometryOwnership">If <c>true</c> the supplied geometry is taken over, otherwise a clone is taken.</param>
            internal static LinearEntity3d Create(Bentley.RalmeNo.LinearGeometry.LinearElement linearGeometry, bool takeGeometryOwnership)
                {
                return new LinearEntity3d(linearGeometry, takeGeometryOwnership);
                }



		/// <summary>
		/// Initializes a new instance of the <see cref="LinearEntity3d" /> class.
		/// </summary>
		/// <param name="assignNewSyncId">if set to <c>true</c> [assign new sync id].</param>
		internal LinearEntity3d(bool assignNewSyncId)
			: base(assignNewSyncId)
			{
			}
		
		#endregion

		#region Normal functions
		
		/// <summary>
		/// Returns an <see cref="IEnumerable{T}" /> object holding the entities that will be deleted together with this entity.
		/// </summary>
		/// <returns>An <see cref="IEnumerable{T}" /> object holding these entities.</returns>
		public override IEnumerable<Bentley.RalmeNo.Model.Entity> GetEntitiesThatWillBeDeletedWithMe()
			{
			// Only a plan parent flagged as generated from 3d is deleted with this element; a
			// parent drawn in plan survives the deletion.
			if (this.ParentActiveLinearEntity2dInPlan != null && this.ParentActiveLinearEntity2dInPlan.IsGeneratedFrom3d)
				yield return this.ParentActiveLinearEntity2dInPlan; // A 2D parent generated from this 3D element is deleted together with it.
			}
		
		
		/// <summary>
		/// Embeds this element in its plan parent only when that parent was authored in plan; a
		/// parent generated from 3d falls back to the base embedding, mirroring the deletion rule
		/// above.
		/// </summary>
		protected override Bentley.RalmeNo.Model.Entity ParentForEmbedding
			{
			get
				{
				if ( this.ParentActiveLinearEntity2dInPlan != null && !this.ParentActiveLinearEntity2dInPlan.IsGeneratedFrom3d )
					return this.ParentActiveLinearEntity2dInPlan;
				else
					return base.ParentForEmbedding;
				}
			}
		
		/// <summary>
		/// Deletion is routed through the plan parent: when that parent has a base 2d entity, the
		/// active 3d element of the base is yielded instead of this one, so the whole chain goes.
		/// With no plan parent, only this element is yielded.
		/// </summary>
		public override IEnumerable<Bentley.RalmeNo.Model.Entity> GetAllItemsForDeletion()
			{
			LinearEntity2dInPlan parent2d = this.ParentActiveLinearEntity2dInPlan;
			if (parent2d != null)
				{
				if ( parent2d.BaseLinearEntity2d != null )
					parent2d = parent2d.BaseLinearEntity2d as LinearEntity2dInPlan;
				yield return parent2d.ActiveLinearEntity3d;
				}
			else
				yield return this;
			}
			
		/// <summary>
		/// Gets the geometry of the linear element. Local changes may be made to the returned LinearElement,
		/// but changes in the LinearElement returned by this method won't be reflected in the LinearEntity3d.
		/// </summary>
		/// <value>
		/// The geometry of the element.
		/// </value>
		public Bentley.RalmeNo.LinearGeometry.LinearElement BaseGeometry
			{
			get
				{
                // Each call returns geometry from the proxy; per the summary above, edits to it
                // are not written back, so callers must go through AssignGeometry.
                return this.LinearElementProxy.GetGeometry();
				}
			}
			
			
			// Strokes the linear entity's 3d geometry
			public Bentley.RalmeNo.LinearGeometry.LinearElement GetStrokedGeometry(double chordTolerance, bool ignoreGaps = true)
			{
                return this.LinearElementProxy.Get3dStrokedGeometry(chordTolerance, ignoreGaps);
            }
			
		/// <summary>
        /// Sets the linear element Geometry. A copy of the LinearElement is made.
        /// </summary>
        /// <param name="linearGeometry">The linear geometry.</param>
        public void AssignGeometry(Bentley.RalmeNo.LinearGeometry.LinearElement linearGeometry)
            {
            // Cloning keeps the caller's instance independent of the geometry this entity owns and
            // disposes.
            AssignGeometryNoClone(linearGeometry.Clone());
            }

        /// <summary>
        /// Assigns the geometry without cloning.
        /// </summary>
        /// <param name="linearGeometry">The linear geometry.</param>
        internal void AssignGeometryNoClone(Bentley.RalmeNo.LinearGeometry.LinearElement linearGeometry)
            {
            this.LinearElementProxy.SetGeometry(linearGeometry);
            }

		/// <summary>
		/// Applies a transformation to this geometry.
		/// </summary>
		/// <param name="transform">The 3d transform to apply.</param>
		public override void Transform(Bentley.GeometryNET.DTransform3d transform)
			{
			// The transformed result is stored through SetGeometry, since changing the fetched
			// geometry alone would not reach the entity.
			LinearElement clone = this.LinearElementProxy.GetGeometry();
			this.LinearElementProxy.SetGeometry(clone.Transform(transform));
			}



		/// <summary>
		/// Returns a cloned copy of this Entity.
		/// </summary>
		/// <returns>A clone of this Entity</returns>
		internal override LinearEntity Clone()
			{
			// Geometry is cloned before handing it to the factory with the ownership flag false,
			// so the clone never shares storage with this entity.
			LinearElement missinggeometry = this.LinearElementProxy.GetGeometry().Clone();
			// Throws if GeometricSpace is not a ThreeDSpace; the clone is always built in the same
			// space as this element.
			var clone = ((this.GeometricSpace as ThreeDSpace).GetLinearEntity3dFactory()).CreateLinearEntity3d(missinggeometry, this.RequiresCivilHandler, false);
			
			this.CopyToClone(clone);
			
			return clone;
			}
			
        /// <summary>
        /// Returns a clone of the entity with a different ThreeDSpace context (copying all dependent child entities.).
        /// </summary>
        /// <returns>A clone of this entity</returns>
        public LinearEntity3d CloneInTargetThreeDSpace(ThreeDSpace targetSpace)
            {
            // Same as Clone, except the factory of the target space is used, so the copy belongs
            // to that space.
            LinearElement missinggeometry = this.LinearElementProxy.GetGeometry().Clone();
            var clone = targetSpace.GetLinearEntity3dFactory().CreateLinearEntity3d(missinggeometry, this.RequiresCivilHandler, false);

            this.CopyToClone(clone);

            return clone;
            }

		/// <summary>
		/// Determines whether an item type may be added to this linear element.
		/// </summary>
		/// <param name="itemType">The item type.</param>
		/// <returns>
		/// True if the item is allowed to be added, false otherwise.
		/// </returns>
		protected override bool AllowItemType(Bentley.ECObjects.Instance.IECInstance itemType)
			{
			// An item type already carried by the plan parent or by any profile in its long
			// section space is refused here, so the same type is never attached twice along the
			// plan, profile and 3d chain.
			if ( this.ParentActiveLinearEntity2dInPlan != null )
				{
				if ( this.ParentActiveLinearEntity2dInPlan.ContainsItemTypeOfType(itemType.ClassDefinition) )
					return false;
					
				if ( this.ParentActiveLinearEntity2dInPlan.LongSectionSpace != null )
					{
					foreach ( ProfileEntity profile in this.ParentActiveLinearEntity2dInPlan.LongSectionSpace?.GetGeometricEntities<ProfileEntity>() )
						{
						if ( profile.ContainsItemTypeOfType(itemType.ClassDefinition) )
							return false;
						}
					}
				}
				
			return true;
			}
		
		/// <summary>
		/// Disposes this instance.
		/// </summary>
		internal void Dispose()
			{
            if (LinearElementProxy != null)
                this.LinearElementProxy.Dispose();
			}





		
		#endregion

		#region Properties
		
		/// <summary>
		/// Gets the parent LinearEntity2dInPlan object that created this LinearEntity3d object.
		/// </summary>
		public LinearEntity2dInPlan ParentActiveLinearEntity2dInPlan
			{
			get { return m_referenceLinearEntity2dInPlanHolder.ObjectReference as LinearEntity2dInPlan; }
			}
		
		protected override void AddRootEntitiesInternal(Bentley.RalmeNo.Model.Entity.AddRelatedEntityDelegate addEntity)
			{
			base.AddRootEntitiesInternal(addEntity);
			// Plan parent and active profile are reported as roots only when both exist and the
			// parent was not generated from 3d; both are tied to the parent's current 3d rule.
			if (this.ParentActiveLinearEntity2dInPlan != null && this.ParentActiveLinearEntity2dInPlan.ActiveProfileEntity != null && !this.ParentActiveLinearEntity2dInPlan.IsGeneratedFrom3d)
				{
				addEntity(this.ParentActiveLinearEntity2dInPlan, this.ParentActiveLinearEntity2dInPlan.CurrentActive3dRule as Bentley.RalmeNo.Objects.RuleManagement.IRule);
				addEntity(this.ParentActiveLinearEntity2dInPlan.ActiveProfileEntity, this.ParentActiveLinearEntity2dInPlan.CurrentActive3dRule as Bentley.RalmeNo.Objects.RuleManagement.IRule);
				}
			}

		
		public ProfileEntity ParentActiveProfile
			{
			get
				{
				if (this.ParentActiveLinearEntity2dInPlan != null)
					return this.ParentActiveLinearEntity2dInPlan.ActiveProfileEntity;
				else
					return null;
				}
			}


		/// <summary>
		/// A feature provider, when present, supplies the named set and the name, so this element
		/// shows under its feature rather than its own.
		/// </summary>
		protected override Bentley.RalmeNo.Model.NamedEntitySet GetNamedEntitySet()
			{
			Bentley.RalmeNo.Model.FeaturizedEntity featureProvider = GetFeatureProvider();
			if (featureProvider != null)
				return featureProvider.NamedEntitySet;
			return base.GetNamedEntitySet();
			}
		
		protected override string GetName()
			{
			Bentley.RalmeNo.Model.FeaturizedEntity featureProvider = GetFeatureProvider();
			if (featureProvider != null)
				return featureProvider.Name;
			return base.GetName();
			}

		internal IList DTMPropertiesLink
			{
			get
				{
				return m_dtmPropertiesLink;
				}
			set
				{
				m_dtmPropertiesLink = value;
				}
			}


		internal Bentley.RalmeNo.Objects.IObjectHolder LinearEntity2dInPlanHolder
			{
			get
				{
				return m_referenceLinearEntity2dInPlanHolder;
				}
			set
				{
				m_referenceLinearEntity2dInPlanHolder = value;
				}
			}

		/// <summary>
		/// Gets the top-down view of the 3d element.
		/// </summary>
		/// <value>
		/// The top-down view of the element.
		/// </value>
		public override Bentley.RalmeNo.LinearGeometry.LinearElement PlanGeometry
			{
			get
				{
				// A profiled element already knows its plan definition; otherwise the vertices are
				// flattened to Z = 0.
				var profiledElement = this.BaseGeometry?.GetAsProfiledElement();
				if (profiledElement != null)
					return profiledElement.PlanDefinition;

				LinearElement resultGeometry = Create2DLineString(this.BaseGeometry);
				if (resultGeometry != null)
					{
					// the input geometry (as vertical profile) is not just a LineString, maybe it is a LinearComplex.
					// It means the Create2DLineString() was not easy to handle LinearComplex and instead of converting it to a LineString,
					// returned an object which is not a LineString (most likely it is a LinearComplex).
					// In that case, create a better plan geometry with Create2DComplex() and convert it to a simpler element for plan if possible.
					if ( resultGeometry.Length > this.BaseGeometry.Length )
						{
						var newComplex = Create2DComplex();
						if ( newComplex != null )
							resultGeometry = Helpers.CreateUnnestedLinearElement( newComplex );
						}

					return resultGeometry;
					}
				else
					return this.BaseGeometry; // maybe it is already in the XY-plane
				}
			}

		LineString Create2DLineString(LinearElement baseGeometry)
			{
			Bentley.GeometryNET.DPoint3d[] tmpPts = baseGeometry.GetLinearPointCollectionFromLineString(Helpers.DefaultPointToPointTolerance).GetVertices();

			// An empty vertex array returns null, which callers read as "no plan geometry could be
			// made".
			if (tmpPts.GetLength(0) < 1)
				return null;

			// DPoint3d is a struct, so each element of the array is changed in place.
			for (int i = 0; i < tmpPts.GetLength(0); i++)
				tmpPts[i].Z = 0.0;
			return new LineString(tmpPts);
			}

		LinearComplex Create2DComplex()
			{
			var orig = this.BaseGeometry as LinearComplex;
			if ( orig == null )
				return null;

			var origSub = orig.GetSubLinearElements();
			var newComplexSubs = new LinearElementCollection();

			foreach ( LinearElement e in origSub )
				{
				var newSub = Create2DLineString( e );
				if ( newSub != null )
					newComplexSubs.AddLinearElement( newSub );
				}

			// Returns null when no sub element yielded vertices, so the caller keeps the line
			// string result.
			if ( newComplexSubs.Count == 0 )
				return null;

			// Sub-elements may overlap. We don't care.

			return new LinearComplex( newComplexSubs.CreateLinearElement() );
			}

		internal override IncrementalLinearClipper GetLinearClipper
			{
			get
				{
				return new IncrementalLinear3dClipper( this );
				}
			}

		#endregion

		#region Nested types

		/// <summary>
		/// Holds two independent results: curve clipping against a boundary, and a boolean split
		/// against mesh surfaces.
		/// </summary>
		internal class IncrementalLinear3dClipper : IncrementalLinearClipper
			{
			private Bentley.RalmeNo.Geometry.IncrementalCurveVectorClipper m_curveClipper;
			private Bentley.RalmeNo.LinearGeometry.LinearElement m_booleanResult;
			private LinearEntity3d m_linearEntity;

			public IncrementalLinear3dClipper( LinearEntity3d linearEntity )
				{
				m_booleanResult = null;
				m_linearEntity = linearEntity;
				Bentley.RalmeNo.LinearGeometry.LinearElement geometry = m_linearEntity.LinearElementProxy.GetGeometry();
				// A clipper is still built on null geometry so later calls need no null check on
				// m_curveClipper.
				if ( geometry != null )
					m_curveClipper = new Bentley.RalmeNo.Geometry.IncrementalCurveVectorClipper( geometry.GetCurveVector() );
				else
					m_curveClipper = new Bentley.RalmeNo.Geometry.IncrementalCurveVectorClipper( null );
				}

			public override void Clip( Bentley.GeometryNET.CurveVector clipBoundary, LinearEntityClippingMethod clipMethod )
				{
				bool keepInside;
				// Only Internal keeps the inside; every other method keeps the outside.
				if ( clipMethod == LinearEntityClippingMethod.Internal )
					keepInside = true;
				else
					keepInside = false;

				m_curveClipper.Clip( clipBoundary, keepInside );
				}

			// We assume of this method that the surface on which the LinearEntity3d is boolean-operated is a PlanarSurface53
			// When meshsurface with non coplanar facets are added it has to be rechecked
			public override void Boolean( SurfaceEntityNameSet meshEntSet, LinearEntityClippingMethod clipMethod )
				{
				Bentley.RalmeNo.LinearGeometry.LinearElement missingGeometry = m_linearEntity.BaseGeometry;
				// Each surface overwrites m_booleanResult, so only the last surface in the set
				// decides the final result.
				foreach ( SurfaceEntity surEnt in meshEntSet )
					DoBoolean( surEnt, missingGeometry, clipMethod );
				}

			private void DoBoolean( SurfaceEntity surEnt, Bentley.RalmeNo.LinearGeometry.LinearElement linearGeometry, LinearEntityClippingMethod clipMethod )
				{
				System.Collections.Generic.List<Bentley.RalmeNo.LinearGeometry.LinearElement> outGeomList = new System.Collections.Generic.List<Bentley.RalmeNo.LinearGeometry.LinearElement>();
				System.Collections.Generic.List<Bentley.RalmeNo.LinearGeometry.LinearElement> inGeomList = new System.Collections.Generic.List<Bentley.RalmeNo.LinearGeometry.LinearElement>();
				System.Collections.Generic.List<Bentley.RalmeNo.LinearGeometry.LineString3d> strokes = new System.Collections.Generic.List<Bentley.RalmeNo.LinearGeometry.LineString3d>();

				// Only a LineString3d can be processed. Make a list of the LineString3ds in the linearGeometry.
				if ( linearGeometry is Bentley.RalmeNo.LinearGeometry.LineString3d )
					strokes.Add( linearGeometry as Bentley.RalmeNo.LinearGeometry.LineString3d );
				else if ( linearGeometry is Bentley.RalmeNo.LinearGeometry.LinearComplex )
					{
					foreach ( Bentley.RalmeNo.LinearGeometry.LinearElement element in (linearGeometry as Bentley.RalmeNo.LinearGeometry.LinearComplex).GetNestedSubLinearElements() )
						{
						if ( element is Bentley.RalmeNo.LinearGeometry.LineString3d )
							strokes.Add( element as Bentley.RalmeNo.LinearGeometry.LineString3d );
						}
					}

				// Get the linearSurface holding the meshsurface polyface list
				Bentley.GeometryNET.PolyfaceHeader ph = (surEnt as MeshSurfaceEntity)?.Surface?.Polyface;
				// Surfaces that are not meshes, or meshes without facets, leave the earlier result
				// untouched.
				if ( ph == null || !ph.HasFacets )
					return;

				// For all strokes in the linearGeometry find all intersections with the polyface list. The parts between
				// the intersections are added to the outGeomList or to the inGeomList.
				foreach ( Bentley.RalmeNo.LinearGeometry.LineString3d stroke in strokes )
					{
					System.Collections.Generic.List<Bentley.GeometryNET.DPoint3d> outLineString = new System.Collections.Generic.List<Bentley.GeometryNET.DPoint3d>();
					System.Collections.Generic.List<Bentley.GeometryNET.DPoint3d> faceIntersectEnds = new System.Collections.Generic.List<Bentley.GeometryNET.DPoint3d>();

					// Process for all vertices in order to find all intersections with the polyface list
					for ( int i = 0; i < stroke.VerticesCount - 1; i++ )
						{
						Bentley.GeometryNET.DPoint3d strokeStart = stroke.Vertex( i );
						Bentley.GeometryNET.DPoint3d strokeEnd = stroke.Vertex( i + 1 );

						if ( i == 0 )
							outLineString.Add( strokeStart );

						Bentley.GeometryNET.DRay3d ray = new Bentley.GeometryNET.DRay3d( strokeStart, strokeEnd );
						System.Collections.Generic.List<Bentley.GeometryNET.DPoint3d> foundIntersections = new System.Collections.Generic.List<Bentley.GeometryNET.DPoint3d>();
						Bentley.GeometryNET.DPoint3d intersectPoint;
						double distance;
						// A fresh visitor is attached per segment so every facet search starts
						// from the first facet.
						Bentley.GeometryNET.PolyfaceVisitor visitor = Bentley.GeometryNET.PolyfaceVisitor.Attach( ph, true );
						visitor.Reset();
						while ( visitor.AdvanceToFacetBySearchRay( ray, 0.0001, out intersectPoint, out distance ) )
							{
							strokeStart.Distance( strokeEnd );
							strokeStart.Distance( intersectPoint );
							strokeEnd.Distance( intersectPoint );
							// A hit lies on the segment only when start-to-hit plus hit-to-end
							// equals the segment length. Example: segment length 10, hit at 4 from
							// the start and 6 from the end gives dif 0 and is kept; a hit beyond
							// the end gives a negative dif and is dropped.
							double dif = (strokeStart.Distance( strokeEnd ) - strokeStart.Distance( intersectPoint )) - strokeEnd.Distance( intersectPoint );

							// The intersection has to be on the strokes line (within a tolerance). It is ensured that all intersections are found.
							// For strokes without intersections the ray continues to the end to almost the entire model
							if ( dif < 0.0001 && dif > -0.0001 )
								foundIntersections.Add( intersectPoint );
							}

						Bentley.GeometryNET.DPoint3d currentFirstInPairPoint = strokeStart;
						// Hits are taken nearest first from the segment start, so outLineString
						// and faceIntersectEnds stay ordered along the stroke.
						while ( foundIntersections.Count > 0 )
							{
							double? shortestDistance = null;
							foreach ( Bentley.GeometryNET.DPoint3d point in foundIntersections )
								{
								// Ties keep the later point because only a strictly smaller stored
								// distance skips it.
								if ( shortestDistance != null && shortestDistance < point.Distance( strokeStart ) )
									continue;

								shortestDistance = point.Distance( strokeStart );
								currentFirstInPairPoint = point;
								}
							faceIntersectEnds.Add( currentFirstInPairPoint );
							outLineString.Add( currentFirstInPairPoint );
							foundIntersections.Remove( currentFirstInPairPoint );
							}
						outLineString.Add( strokeEnd );
						}

					// Build the paths between consecutive intersections
					Bentley.GeometryNET.DPoint3d lastEnd = stroke.Vertex( 0 );
					Bentley.GeometryNET.DPoint3d currentEnd = stroke.Vertex( stroke.VerticesCount - 1 );
					// The last pass runs from the last intersection to the stroke end
					for ( int j = 0; j <= faceIntersectEnds.Count; j++ )
						{
						if ( j == faceIntersectEnds.Count )
							currentEnd = stroke.Vertex( stroke.VerticesCount - 1 );
						else
							currentEnd = faceIntersectEnds[j];

						// Catch the case where the end stroke vertex is (almost) the same
						if ( lastEnd.X - currentEnd.X < 0.0001 && lastEnd.X - currentEnd.X > -0.0001 &&
								lastEnd.Y - currentEnd.Y < 0.0001 && lastEnd.Y - currentEnd.Y > -0.0001 &&
								lastEnd.Z - currentEnd.Z < 0.0001 && lastEnd.Z - currentEnd.Z > -0.0001 )
							continue;

						// Check if this part is inside or outside
						Bentley.GeometryNET.DPoint3d centerPoint = new Bentley.GeometryNET.DPoint3d();
						centerPoint.X = ((lastEnd.X + currentEnd.X) / 2);
						centerPoint.Y = ((lastEnd.Y + currentEnd.Y) / 2);
						centerPoint.Z = ((lastEnd.Z + currentEnd.Z) / 2);
						double? shortestDistance = null;
						Bentley.GeometryNET.DPoint3d closestPoint = new Bentley.GeometryNET.DPoint3d();
						Bentley.GeometryNET.DVector3d closestNormal = new Bentley.GeometryNET.DVector3d();
						Bentley.GeometryNET.PolyfaceVisitor visitor = Bentley.GeometryNET.PolyfaceVisitor.Attach( ph, true );
						visitor.Reset();
						// The facet whose centroid is nearest the piece midpoint decides the side;
						// nearest centroid stands in for nearest facet.
						while ( visitor.AdvanceToNextFace() )
							{
							Bentley.GeometryNET.DPoint3d point;
							Bentley.GeometryNET.DVector3d normal;
							double area;
							if ( visitor.TryGetFacetCentroidNormalAndArea( out point, out normal, out area ) )
								{
								if ( shortestDistance != null && shortestDistance < centerPoint.Distance( point ) )
									continue;

								shortestDistance = centerPoint.Distance( point );
								closestPoint = point;
								closestNormal = normal;
								}
							}

						// Get all points between found intersect (lastEnd and CurrentEnd)
						System.Collections.Generic.List<Bentley.GeometryNET.DPoint3d> outLineString2 = new System.Collections.Generic.List<Bentley.GeometryNET.DPoint3d>();
						bool endFound = false;
						foreach ( Bentley.GeometryNET.DPoint3d point in outLineString )
							{
							// Exact struct equality is used, which works because the stored points
							// are the same values copied from the stroke and hit list.
							if ( point == lastEnd )
								endFound = true;
							if ( endFound )
								outLineString2.Add( point );
							if ( point == currentEnd )
								break;
							}

						// Make an internal or external LinearElement based on the angle difference between the normal to the
						// surface and the vector from the closest point on the surface to the center of the line
						if ( outLineString2.Count > 1 )
							{
							Bentley.GeometryNET.DVector3d normalVec = new Bentley.GeometryNET.DVector3d( closestPoint, centerPoint );
							// A vector from the facet centroid to the midpoint pointing against
							// the facet normal (cosine below zero) puts the piece outside; a zero
							// or positive cosine puts it inside.
							if ( normalVec.AngleTo( closestNormal ).Cos < 0.0 )
								{
								Bentley.RalmeNo.LinearGeometry.LineString3d lineString = Bentley.RalmeNo.LinearGeometry.LineString3d.Create1( outLineString2.ToArray() );
								outGeomList.Add( lineString );
								outLineString2.Clear();
								}
							else
								{
								Bentley.RalmeNo.LinearGeometry.LineString3d lineString = Bentley.RalmeNo.LinearGeometry.LineString3d.Create1( outLineString2.ToArray() );
								inGeomList.Add( lineString );
								outLineString2.Clear();
								}
							}
						lastEnd = currentEnd;
						}
					}

				// Assign the boolean result
				Bentley.RalmeNo.LinearGeometry.LinearComplex result = null;
				// A null result, left when the chosen side is empty, makes GetBooleanResult report
				// ERROR.
				if ( clipMethod == LinearEntityClippingMethod.External && outGeomList.Count != 0 )
					result = new Bentley.RalmeNo.LinearGeometry.LinearComplex( outGeomList.ToArray() );
				else if ( clipMethod == LinearEntityClippingMethod.Internal && inGeomList.Count != 0 )
					result = new Bentley.RalmeNo.LinearGeometry.LinearComplex( inGeomList.ToArray() );

				// Assign the result
				m_booleanResult = result;
				}

			public override ClippingResult GetBooleanResult()
				{
				ClippingResult clippingResult = new ClippingResult();
				clippingResult.Status = ClippingStatus.ERROR;
				if ( m_booleanResult != null )
					{
					clippingResult.Status = ClippingStatus.SUCCESS;
					clippingResult.ClippedElement = m_booleanResult;
					}
				return clippingResult;
				}

			public override ClippingResult GetClippingResult()
				{
				ClippingResult result = new ClippingResult();
				result.Status = ClippingStatus.SUCCESS;
				// Success is reported even with no curve left, in which case ClippedElement stays
				// unset.
				if ( m_curveClipper.CurveVector != null )
					{
					LinearElement newGeom = LinearElement.CreateFromCurveVector( m_curveClipper.CurveVector, true );
					result.ClippedElement = newGeom;
					}
				return result;
				}

			public override void AssignResultToLinearEntity( LinearEntity linearEntity )
				{
				if ( m_curveClipper.CurveVector != null )
					{
					LinearElement newGeom = LinearElement.CreateFromCurveVector( m_curveClipper.CurveVector, true );
					((LinearEntity3d)linearEntity).AssignGeometry( newGeom );
					}

				// Runs even when no clipped geometry was assigned, so the target is always marked
				// as representing this element.
				linearEntity.SetRepresentionOf( m_linearEntity );
				}

			}

		#endregion

		#region Internal interfaces
		
        /// <summary>
        /// Sets whether the element requires the civil element handler.
        /// </summary>
        /// <param name="value"></param>
        internal void SetRequiresCivilHandler(bool value)
            {
            RequiresCivilHandler = value;
            }

                                                                        
		public IEnumerable<DTMEntityByElementsRule> GetDTMRules()
			{
			foreach (DTMEntityByElementsRule dtmByElementRule in m_dtmPropertiesLink )
				yield return dtmByElementRule;
			}

		internal override void DoNotInheritFromLinearEntityInAnOutsideAssembly()
			{
			}
		
		#endregion
		}
	}
