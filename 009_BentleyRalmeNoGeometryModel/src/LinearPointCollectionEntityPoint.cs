namespace Bentley.RalmeNo.GeometryModel
	{
	using Bentley.ECObjects.Instance;
	using System;
	
	/// <summary>
	/// This class represent a point of a polyline.
	/// </summary>
	public sealed class LinearPointCollectionEntityPoint : Bentley.RalmeNo.Model.Entity
		{
		#region Private storage
			private Bentley.GeometryNET.DPoint3d m_point;
			private int m_index;

		#endregion
		
		#region Construction
		private LinearPointCollectionEntityPoint()
			{
			}
			
			
			/// <summary>
			/// Creates a new instance of the class.
			/// </summary>
			/// <returns></returns>
			internal static LinearPointCollectionEntityPoint Create()
                {
                return new LinearPointCollectionEntityPoint();
                }

        /// <summary>
        /// Creates a LinearPointCollectionEntityPoint.
        /// </summary>
        /// <param name="pnt">Coordinate of the LinearPointCollectionEntityPoint.</param>
			/// <param name="index"></param>
			public LinearPointCollectionEntityPoint(Bentley.GeometryNET.DPoint3d pnt, int index)
				{
				// The index is stored as given and is not checked against the position in any
				// collection.
				m_index = index;
				m_point = pnt;
				}
		#endregion

		#region Properties
			

			public Bentley.GeometryNET.DPoint3d Point
				{
				get	{ return m_point;}
				set	{ m_point = value;}
				}

			public double X
				{
				get	{ return m_point.X;}
				// The setters write to the field directly; a copy of Point taken earlier is not
				// updated.
				set	{ m_point.X = value;}
				}

			public double Y
				{
				get	{ return m_point.Y;}
				set	{ m_point.Y = value;}
				}

			public double Z
				{
				get	{ return m_point.Z;}
				set	{ m_point.Z = value;}
				}

			public int Index
				{
				get	{ return m_index;}
				set	{ m_index = value;}
				}

		#endregion
		}
	}
