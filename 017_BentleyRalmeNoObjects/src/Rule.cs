using System;
using System.ComponentModel;
using System.Linq;

using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;

using Bentley.RalmeNo.Objects.CustomAttributes;
using Bentley.EC.Persistence;
using Bentley.ECObjects;
using Bentley.Exceptions;
using Bentley.RalmeNo.Objects.Rules;
using Bentley.RalmeNo.Objects.Engine;

namespace Bentley.RalmeNo.Objects
	{
	#region DependentObjectsGatherer

	/// <summary>
	///	All Rule Processor DependentObjectsGatherers derive from this and return a new DependentObjectsFilter so that the GatherDependentObjects process
	/// will process just the relationships you want to process.
	/// </summary>
	public abstract class DependentObjectsFilter
		{
		/// <param name="relation">The relation.</param>
		/// <param name="relationIndex">Index of the relation.</param>
		/// <returns></returns>
		public abstract bool CheckRelation(DirectedRelationship relation, int relationIndex);

		/// <summary>
		/// Gets the number of types this filter uses
		/// </summary>
		/// <value>The relation type count.</value>
		public abstract int RelationTypeCount { get; }
		}

	/// <summary>
	/// All Rule Processor DependentObjectsGatherers derive from this and return a new DependentObjectsFilter so that the GatherDependentObjects process
	/// will process just the relationships you want to process. For instance, this class contains the IsNotInterestByReadOnlyRelated property to tell the
	/// system whether or not to transport from Read/only endpoints or not. <see cref="DependentObjectsFilter"/>
	/// </summary>
	public abstract class DependentObjectsGatherer
		{
		/// <summary>
		///  Called for each Related Object to which the Key of the object being examined to gather dependent objects is related
		/// </summary>
		/// <param name="relation">The relation to which the object being examined is related.</param>
		/// <param name="objectKey">The object key to the dependent/related object.</param>
		/// <example>
		/// Each rule processor sets its own list of relationships to gather; In the wave processing example it is derived classes of
		/// IWaveRelationshipDefiner that provide an instance of the DependantObjectsFilter object. In the RowProcessing example
		/// pretty much all relationships except FacetedRelationships are set.  Your class must override this and look for the type of 
		/// relationship that it wants to handle.  For the RowProcessing example it looks for DiagramComponentRelationship.
		/// The system calls this OnRelatedObject function for each object to which the ObjectKey object was related, and the Filter
		/// is used to allow it to pass only the objects that we are interested in.
		///    
		/// A simple example to show how this is used is the NameEvaluatingRuleProcessor NumberDataCell:
		/// The name processor processes the related dependent objects, any object that is related to this cell as the cell Name requires.
		/// The name processor OnRelatedObject function checks for the various types of relation that might relate to the Name.  If 
		/// we only cared about one of them we might want to return a new DependentObjectsFilter with ECHelpers.IsSourceNamed( DirectedRelationship )
		/// <code>
		/// class MyDependentObjectsFilter : DependantObjectsFilter 
		/// {
		///		OnRelatedObject(DirectedRelationship relationToDependant, ECObjectKey dependentObjectKey)
		///		{
		///			if (ECHelpers.IsSourceNamed(relationToDependant))
		///			{
		///				< code to handle RuleNames, store or update Names ></code>
		///		}
		///	}
		/// </example>
		public abstract void OnRelatedObject(DirectedRelationship relation, ObjectAccessor objectKey);

		/// <summary>
		/// Gets the DependentObjectsFilter for passing into the Retrieve functions in the ObjectSpace.
		/// </summary>
		/// <value>The filter.</value>
		public abstract DependentObjectsFilter Filter { get; }

		/// <summary>
		/// Gets a value indicating whether [is not interest by read only related].
		/// </summary>
		/// <value>
		/// <c>true</c> if [is not interest by read only related]; otherwise, <c>false</c>.
		/// </value>
		public abstract bool IsNotInterestByReadOnlyRelated { get; }

		/// <summary>
		/// Gets the index of the relation type - use this to key into a ReadOnly flag in the Built Rule
		/// </summary>
		/// <value>The index of the relation type.</value>
		public abstract int RelationTypeIndex { get; }
		}

	/// <summary>
	/// To get the actual CLR Object | Reference for an object you call ObjectTracker.GetObject(key) - to prevent objects from being lost this returns an accessor for the reference
	/// however - so you usually don't hold a strong reference - only process the reference within the limitations of this accessor.
	/// </summary>
	public struct ObjectAccessor
		{
		/// <summary>
		/// Because this is a struct, copies made before the first CLRObject read do not share the
		/// cached object, and each copy fetches it again.
		/// </summary>
		private IObjectTracker m_objectTracker;
		private Object m_object;
		private ObjectKey m_objectKey;

		/// <summary>
		/// The tracker and key are stored, and the object is fetched lazily on first access rather
		/// than at construction.
		/// </summary>
		internal ObjectAccessor(IObjectTracker objectTracker, ObjectKey objectKey)
			{
			m_objectTracker = objectTracker;
			m_objectKey = objectKey;
			m_object = null;
			}

		/// <summary>
		/// Gets the CLR object for the key that this accessor was created by. Only got while processing, do not hold a reference.
		/// get/set before processing or after may result in state issues.
		/// </summary>
		public Object CLRObject
			{
			get
				{
				// Only a non-null result is cached. A lookup that returns null is repeated on
				// every access.
				if (m_object == null)
					m_object = m_objectTracker.GetObject(m_objectKey);
				// The accessor itself keeps the reference cached, so a stored copy holds the
				// object alive longer than the processing step.
				return m_object;
				}
			}
		}
	#endregion
	}
