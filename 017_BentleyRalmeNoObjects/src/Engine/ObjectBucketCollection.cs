/*
 * Holds ObjectBucket entries keyed by each bucket's own ObjectKey, so a bucket can be found by
 * key, found by position, or given a new key in place. All lookups go through TryGetValue, which
 * uses the backing Dictionary when there is one and otherwise uses the collection's Contains check
 * and key indexer.
 */
using System;
using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.Objects.Engine {
		internal class ObjectBucketCollection : KeyedItemCollection<ObjectKey, ObjectBucket> {

				static KeyComparer s_comparer = new KeyComparer();

				/// <summary>
				/// Equality and hashing defer entirely to ObjectKey's own Equals and GetHashCode.
				/// </summary>
				class KeyComparer : System.Collections.Generic.IEqualityComparer<ObjectKey> {

						#region IEqualityComparer<Key> Members

						bool System.Collections.Generic.IEqualityComparer<ObjectKey>.Equals(ObjectKey x, ObjectKey y) {
								return x.Equals(y);
						}

						int System.Collections.Generic.IEqualityComparer<ObjectKey>.GetHashCode(ObjectKey obj) {
								return obj.GetHashCode();

						}

						#endregion
				}

				public ObjectBucketCollection(int expectedSize)
						: base(s_comparer, (expectedSize > 1) ? 3 : 1, expectedSize) {
				}

				/// <summary>
				/// Returns the bucket's position in the collection, or -1 when no bucket has that
				/// key.
				/// </summary>
				public int IndexOfKey(ObjectKey key) {
						ObjectBucket item;
						if (TryGetValue(key, out item)) {
								return IndexOf(item);
						}
						return -1;
				}

				protected override ObjectKey GetKeyForItem(ObjectBucket item) {
						return item.ObjectKey;
				}

				public void ReplaceKey(ObjectKeyInternal oldKey, ObjectKeyInternal newKey, Bentley.ECObjects.Instance.IECRelationshipInstance relInstance) {
						ObjectBucket key;
						if (TryGetValue(oldKey, out key)) {
								// The collection is re-keyed before the bucket's ObjectKey is
								// reassigned, so GetKeyForItem still yields oldKey while
								// ChangeItemKey runs. When oldKey is absent, the method does
								// nothing.
								ChangeItemKey(key, newKey);
								key.ObjectKey = newKey;

								key.SetExplicitRelation(relInstance);

								return;
						}
				}

				public bool TryGetValue(ObjectKey key, out ObjectBucket value) {
						// Dictionary can be null. In that case the lookup falls back to Contains
						// and the key indexer.
						if (Dictionary != null) {
								return Dictionary.TryGetValue(key, out value);
						}

						if (this.Contains(key)) {
								value = this[key];
								return true;
						}

						value = null;
						return false;
				}
		}
}
