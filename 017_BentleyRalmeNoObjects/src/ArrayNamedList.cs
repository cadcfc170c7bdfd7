using System;
using System.Collections;
using System.Collections.Generic;
using Bentley.RalmeNo.Objects.Engine;

namespace Bentley.RalmeNo.Objects
	{
	/// <summary>
	/// ArrayNamedList is an implementation of ICollection and INamedList
	/// </summary>
	public class ArrayNamedList : INamedList
		{
		/// <summary>
		/// Keys compare with the current culture and ignore case, so "Pipe" and "PIPE" are the same
		/// name, and adding both throws a duplicate key error.
		/// </summary>
		public OrderedDictionary<string, object> m_list = new OrderedDictionary<string, object>(StringComparer.CurrentCultureIgnoreCase);

		/// <summary>
		/// Holds per-prefix state for the name generator and lives as long as this list, so it is
		/// not reset by Clear.
		/// </summary>
		IDictionary<string,PrefixInfo> m_prefixList = new Dictionary<string,PrefixInfo>();

		///<summary>
		///</summary>
		public ArrayNamedList ()
			{
			}

		#region INamedList

		/// <summary>
		/// Check whether the name exists in the list.
		/// </summary>
		/// <param name="name">The name to check.</param>
		/// <returns>true, if the name exists.</returns>
		public bool Contains (string name)
			{
			// The lookup ignores case, so a name differing only in case counts as present.
			return m_list.ContainsKey (name);
			}

		/// <summary>
		/// Check whether the object exists in the list.
		/// </summary>
		/// <param name="obj">The object to check.</param>
		/// <returns>true, if the object exists.</returns>
		public bool Contains (object obj)
			{
			foreach (object o in m_list.Values) 
				{
				// This is a reference comparison; an equal but distinct object does not match.
				if (obj == o)
					return true;
				}
			return false;
			}
		
		/// <summary>
		/// Gets the object at a particular index.
		/// </summary>
		/// <param name="index"> The index to access into the list.</param>
		/// <returns>object at a particular index.</returns>
		public object this [int index]
			{
			get {return m_list[index]; }
			}

		/// <summary>
		/// Return the object with the given name.
		/// </summary>
		/// <param name="name">The name of the object in the list.</param>
		/// <returns>The object, or null if the name is not in the list.</returns>
		public object this [string name]
			{
			get
				{
				object o;
				// A missing name leaves o at null, so a stored null value and an absent name look
				// the same to callers.
				m_list.TryGetValue (name, out o);
				return o;
				}
			}

		/// <summary>
		/// Insert element with a name at a particular index.
		/// </summary>
		/// <param name="index"> index of the object</param>
		/// <param name="value"> value of the object</param>
		/// <param name="name">The user defined name of the object</param>
		public void Insert (int index, object value, string name)
			{
			// Order matters here: the entry goes in at the given position and later entries shift
			// up by one.
			m_list.Insert (index, name, value);
			}

		/// <summary>
		/// Removes an object  by name.
		/// </summary>
		/// <param name="name"> Name of the object to remove.</param>
		public void RemoveFromName (string name)
			{
			m_list.Remove (name);
			}

		/// <summary>
		/// Add a name and value an object
		/// </summary>
		/// <param name="value"> The value to add.</param>
		/// <param name="name "> The name of the object.</param>
		/// <returns>The resulted index</returns>
		public int Add (object value, string name)
			{
			// A duplicate name, compared ignoring case, makes this throw before the count is read.
			m_list.Add (name, value);
			// The new entry is always appended, so its index is the count minus one; for example,
			// the third add returns 2.
			return m_list.Count-1;
			}

		/// <summary>
		/// Return object with a particular name.
		/// </summary>
		/// <param name="name">The name of the object.</param>
		/// <returns>object with the particular name</returns>
		public object GetFromName (string name)
			{
			return this[name];
			}

		/// <summary>
		/// Get the name of an object.
		/// </summary>
		/// <param name="obj">The object</param>
		/// <returns>The name of the object.</returns>
		public string GetNameFromObject (Object obj)
			{
			// Finds the position by value, then walks the keys to that same position, because
			// names are not indexed by position.
			int index = m_list.IndexOfValue (obj);
			if (-1 != index)
				{
				int i = 0;
				foreach (string s in m_list.Keys)
					{
					if (i == index) return s;
					i++;
					}
				}
			return null;
			}

		/// <summary>
		/// Returns the next available name as a string that has not yet been used.
		/// </summary>
		/// <returns> The next available name.</returns>
		public string GetNextAvailableName (string prefix, string suffix)
			{
			// The shared prefix table lets repeated calls for the same prefix carry on from
			// earlier results.
			return NamedListHelper.GetNextAvailableName (this, m_prefixList, prefix, suffix);
			}

		/// <summary>
		/// Return a unique name for the given name. 
		/// </summary>
		/// <param name = "name"> The name to check for uniqueness. </param>
		/// <returns>
		/// The same name if this name has not yet been used, otherwise
		/// a unique name is generated.
		/// </returns>
		public string GetUniqueName (string name)
			{
			// With no suffix, the name itself is treated as the prefix.
			return GetUniqueName (name, null);
			}

		/// <summary>
		/// Returns a unique name based on the root name provided.
		/// </summary>
		/// <returns></returns>
		public string GetIncrementalName(string rootName)
			{
			return NamedListHelper.GetIncrementalName(this, rootName);
			}

		/// <summary>
		/// Return a unique name for the given name and suffix.
		/// </summary>
		/// <param name="name"> The name to check for uniqueness.</param>
		/// <param name="suffix">The suffix to test append to name to check for uniqueness.</param>
		/// <returns>
		/// If adding the suffix results in a name not used, the original
		/// name is returned, otherwise, a unique name is produced based
		/// on the original name with the suffix.
		/// </returns>
		public string GetUniqueName (string name, string suffix)
			{
			string result = name;

			// treat the name as a prefix and make sure no other instances exists
			if (string.IsNullOrEmpty (suffix))
				{
				// A null name always goes to the generator, even when nothing clashes.
				if (result == null || ExistName (result))
					result = GetNextAvailableName (result, null);
				}
			else
				{
				// Only the joined name+suffix is checked, so a bare name that is already used does
				// not force a new name.
				if (result == null || ExistName (result + suffix))
					result = GetNextAvailableName (result, suffix);
				}
			return result;
			}

		/// <summary>
		/// Figure out if the name exists in ArrayNamedList
		/// </summary>
		/// <param name="name">The name to check.</param>
		/// <returns>True if the name exists in the list</returns>
		public bool ExistName (string name)
			{
			object o;
			return m_list.TryGetValue (name,out o);
			}

		/// <summary>
		/// Rename an object in the list.
		/// </summary>
		/// <param name="oldName">The old name of the object.</param>
		/// <param name="newName">The new name of the object.</param>
		public void Rename (string oldName, string newName)
			{
			object o;
			// The object is removed and added again, so after a rename it moves to the end of the
			// order.
			if (m_list.TryGetValue (oldName, out o))
				{
				if (StringComparer.CurrentCultureIgnoreCase.Equals (oldName, newName) || !m_list.ContainsKey (newName))
					m_list.Remove (oldName);
				// A newName already used by another entry, ignoring case, throws here while
				// oldName is still in the list, so the object is kept.
				m_list.Add (newName, o);
				}
			}

		#endregion //INamedList

		#region ICollection Members

		/// <summary>
		/// Clear all entries of the list
		/// </summary>
		public void Clear ()
			{
			m_list.Clear ();
			}

		/// <summary>
		///  copy the entire ArrayNamedList to an Array starting at a particualr index.
		/// </summary>
		/// <param name="array">The original array</param>
		/// <param name="index">The index to start from.</param>
		public void CopyTo (Array array, int index)
			{
			throw new Exception ("The method or operation is not implemented.");
			}
		
		/// <summary>
		/// Gets the number of items in the ArrayNamedList.
		/// </summary>
		public int Count
			{
			get {return m_list.Count; }
			}

		/// <summary>
		/// Gets a value indicating whether access to the ArrayNamedList is synchronized (thread-safe).
		/// </summary>
		/// <remarks>
		/// This property is not supported.
		/// </remarks>
		public bool IsSynchronized
			{
			get {return false; }
			}

		/// <summary>
		///  Gets an object that can be used to synchronize access to the ICollection.
		/// </summary>
		/// <remarks>
		/// Currently this property returns the ArrayNamedList itself.
		/// 
		/// Derived classes should ideally implement this property to return either 
		/// <see cref="SyncRoot"/> or another object that is used to synchronize access to the <b>ICollection</b>.
		/// </remarks>
		public object SyncRoot
			{
			// Locking on the list instance itself is the only synchronisation object this type
			// provides.
			get {return this; }
			}

		#endregion

		#region IEnumerable Members

		/// <summary>
		/// Gets an enumerator (IEnumerator) to enumerate over the items in this collection.
		/// </summary>
		/// <returns>An enumerator.</returns>
		public IEnumerator GetEnumerator ()
			{
			// Yields values in insertion order; the names are not exposed through enumeration.
			foreach (object o in m_list.Values)
				yield return o;
			}

		#endregion
		}
	}
