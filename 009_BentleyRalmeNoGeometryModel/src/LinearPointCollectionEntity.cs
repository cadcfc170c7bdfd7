namespace Bentley.RalmeNo.GeometryModel
	{
	using Bentley.ECObjects.Instance;
	using System.Collections.Generic;
	using System.Collections;
	
	/// <summary>
	/// This class represent points of a polyline.
	/// </summary>
	public sealed class LinearPointCollectionEntity : Bentley.RalmeNo.Model.Entity
		{
		#region Private storage
			private System.Collections.IList m_pointArray = new System.Collections.ArrayList();
			private Bentley.RalmeNo.Objects.IObjectHolder m_linearElementHolder = new Bentley.RalmeNo.Objects.ObjectHolder();


		#endregion
		
		#region Construction
		private LinearPointCollectionEntity()
			{
			}
			
			
			/// <summary>
			/// Creates a new instance of the class.
			/// </summary>
			/// <returns></returns>
			internal static LinearPointCollectionEntity Create()
                {
                return new LinearPointCollectionEntity();
                }

            /// <summary>
            /// Create a LinearPointCollectionEntity based on a LinearElement and its list of LinearPoint.
            /// </summary>
            /// <param name="linearElement"></param>
            /// <param name="pts"></param>
            public LinearPointCollectionEntity(LinearEntity2d linearElement, Bentley.RalmeNo.LinearGeometry.LinearPointCollection pts)
            {
                // Indexes follow the enumeration order of the collection, starting at zero.
                int index = 0;
                foreach (Bentley.RalmeNo.LinearGeometry.LinearPoint pnt in pts)
                {
                    LinearPointCollectionEntityPoint ptEntity = new LinearPointCollectionEntityPoint(pnt.Coordinates, index);
                    m_pointArray.Add(ptEntity);
                    index++;
                }
                m_linearElementHolder.ObjectReference = linearElement;
            }

            /// <summary>
            /// Create an entity which is a collection of points. This points may represent the points of a LinearElement. 
            /// If this collection is associated to a LinearElement object, it will be used to rebuild the LinearElement if it changes for stroke rasterization or for temporary plotting
            /// (for mobile applicaiton for instance). In that case, the LinearElement must have as underlying geometry a resulting geometry from the 
            /// LinearPointCollection.CreateLinearElement() method. 
            /// </summary>
            /// <param name="linearElement"></param>
            /// <param name="pts"></param>
            public LinearPointCollectionEntity(LinearEntity2d linearElement, Bentley.GeometryNET.DPoint3d[] pts)
            {
                for (int i = 0; i < pts.Length; i++)
                {
                    LinearPointCollectionEntityPoint ptEntity = new LinearPointCollectionEntityPoint(pts[i], i);
                    m_pointArray.Add(ptEntity);
                }
                // The 2d entity is kept so PointCollection can parameterize the points against its
                // geometry.
                m_linearElementHolder.ObjectReference = linearElement;
        }

        #endregion

        #region Properties

            /// <summary>
            /// Return a duplicate of the object LinearPointCollection, taking into account the modifications done to the properties array of entities.
            /// The CurveVectorParameter of a point is only valid when the LinearPointCollection object is returned by the method. If needed, the parametrization can be reconstructed
            /// using the method LinearPointCollection.RecomputeParameters().
            /// </summary>
            public Bentley.RalmeNo.LinearGeometry.LinearPointCollection PointCollection
            {
                get
                {
                    // Rebuilt on every read, so changes to the stored points always show up here,
                    // while editing the returned collection changes nothing stored.
                    List<Bentley.GeometryNET.DPoint3d> vertices = new List<Bentley.GeometryNET.DPoint3d>();
                    foreach (LinearPointCollectionEntityPoint pt in this.m_pointArray)
                    {
                        vertices.Add(pt.Point);
                    }
                    Bentley.RalmeNo.LinearGeometry.LinearElement baseGeom = null;
                    // With no linked entity a 3d line string through the stored points serves as
                    // the base geometry.
                    if (this.m_linearElementHolder.ObjectReference == null)
                        baseGeom = new Bentley.RalmeNo.LinearGeometry.LineString3d(vertices.ToArray());
                    else
                    {
                        // Throws if the referenced object is not a LinearEntity2d, because the
                        // "as" cast then returns null.
                        baseGeom = (this.m_linearElementHolder.ObjectReference as LinearEntity2d).BaseGeometry;
                    }

                    return new Bentley.RalmeNo.LinearGeometry.LinearPointCollection(vertices.ToArray(), baseGeom);
                }
                set
                {
                    // Replacing the points renumbers them from zero and keeps the linked entity.
                    m_pointArray.Clear();
                    int index = 0;
                    foreach (Bentley.RalmeNo.LinearGeometry.LinearPoint pnt in value)
                    {
                        LinearPointCollectionEntityPoint ptEntity = new LinearPointCollectionEntityPoint(pnt.Coordinates, index);
                        m_pointArray.Add(ptEntity);
                        index++;
                    }
                }
            }

		internal Bentley.RalmeNo.Objects.IObjectHolder LinearEntityHolder
			{
			get	{ return m_linearElementHolder; }
			set	{ m_linearElementHolder = value; }
			}

		internal IList PointArrayList
			{
			// Exposes the live list; callers adding entries must keep them
			// LinearPointCollectionEntityPoint, since PointCollection casts each entry to that
			// type.
			get	{ return m_pointArray;}
			set	{ m_pointArray = value;}
			}

		#endregion
		}
	}
