using System.Collections;
using System.Collections.Generic;

namespace Bentley.RalmeNo.SDK
{
	// Defines an object that you can enumerate using the C# 'foreach' statement or VB.NET 'For Each' statement.
	// 'foreach' or 'for each' calls the GetEnumerator method to retrieve an enumerator of type
	//  System.Collections.Generic.IEnumerator for the container.
	internal class AlignmentCollection : IEnumerable<Bentley.RalmeNo.GeometryModel.SDK.Alignment>
	{
		#region members
		AlignmentCollectionWrapper m_col;
		// A .NET delegate used for callbacks to a C++ generator function.
		public delegate AlignmentCollectionWrapper Generator();
		Generator m_generator;
		#endregion

		#region ctors/dtors
		public AlignmentCollection(AlignmentCollectionWrapper col)
		{
			m_generator = null;
			m_col = col;
		}
		#endregion

		#region methods
		/// <summary>
		/// A generator, when set, takes priority and yields a fresh wrapper for each enumeration,
		/// so repeated foreach loops each start from the beginning; the enumerator owns it.
		/// </summary>
		public virtual IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.Alignment> GetEnumeratorExp()
		{
			if (null != m_generator)
			{
				return new AlignmentEnumerator
				(m_generator(), true);
			}
			// Without a generator, every enumerator shares the one wrapper, so two enumerations at
			// once move the same cursor.
			return new AlignmentEnumerator
			(m_col);
		}
		
		// IEnumerable<T> 'Members'
		IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.Alignment> IEnumerable<Bentley.RalmeNo.GeometryModel.SDK.Alignment>.GetEnumerator()
		{
			return GetEnumeratorExp();
		}
		#endregion
		
		#region IEnumerable 'Members'
		public virtual System.Collections.IEnumerator GetEnumerator()
		{
			return GetEnumeratorExp();
		}
		#endregion
		
		/// <summary>
		/// Exactly one of m_col and m_generator is set by each constructor.
		/// </summary>
		public AlignmentCollection(Generator generator)
		{
			m_col = null;
			m_generator = generator;
		}
	};
}
