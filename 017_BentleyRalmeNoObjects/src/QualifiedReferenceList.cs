using System;
using System.Collections.Generic;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Objects.Engine;
using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.Objects
{
    /// <summary>
    /// This class encapsules the access to related objects containing the added property value information locally.
    /// </summary>
    public class QualifiedReferenceList
    {
        /// <summary>
        /// The inner list is fetched through the delegate on every access, so the wrapper follows
        /// whatever list the owner currently holds.
        /// </summary>
        public delegate IListWithProperties GetInnerListDelegate();

        private GetInnerListDelegate m_del;
        private InfoHolder m_infosHolder;

        private void LogRelation()
        {
            var list = InnerList as BaseObjectList;

            if (list != null)
                {
                Engine.ObjectSpace.Logger.Log ("REL:{0}", list.Relation.ToString ());
                }
        }

        /// <summary>
        /// Returns the inner list which should know about what type of list it is wrapping.
        /// </summary>
        public IListWithProperties InnerList
        {
            get { return m_del(); }
        }

        /// <summary>
        /// Ctor with a delegate, this delegate returns the inner list wrapped by this class.
        /// </summary>
        /// <param name="del">A delegate used to return the underlying list.</param>
        public QualifiedReferenceList
            (
            GetInnerListDelegate del
            )
        {
            // The helper only keeps a back pointer; every count it gives is worked out again from
            // the inner list on each call.
            m_infosHolder = new InfoHolder(this);
            m_del = del;
        }

        /// <summary>
        /// The total number of qualified references in the whole list.
        /// </summary>
        public int Count
        {
            get
                {
                // This walks the whole inner list, so it costs time in proportion to its length on
                // each call.
                return m_infosHolder.TotalCount;
                }
        }

        /// <summary>
        /// Search for the index of the object from the list.
        /// </summary>
        /// <param name="o">A qualified reference to be searched for.</param>
        /// <returns></returns>
        public int IndexOf
            (
            QualifiedReference o
            )
        {
            // Take the index as a bucket first in the list
            int index = InnerList.IndexOf (o.ReferencedObject);
            if (index == -1)
                return -1;
            // then look for the specific index for the object in the info
            ModelRelationshipInfo info = InnerList.GetModelRelationshipAt (index);

            int holderIndex = info != null ? info.IndexOf (o.Holder) : -1;
            if (holderIndex != -1)
                return m_infosHolder.GetStartIndex (index) + holderIndex;

            return -1;
        }

        private int GetIndexOfBucketContainingIndex
            (
            int index
            )
        {
            return m_infosHolder.GetIndexOfBucketContainingIndex(index);
        }

        private ModelRelationshipInfo GetBucketContainingIndex
            (
            int index
            )
        {
            int innerPos = GetIndexOfBucketContainingIndex (index);
            if (innerPos == -1)
                return null;

            return InnerList.GetModelRelationshipAt (innerPos);
        }

        /// <summary>
        /// Returns a qualified reference at a given index position.
        /// </summary>
        /// <param name="index">The index position.</param>
        /// <returns></returns>
        public QualifiedReference GetAt
            (
            int index
            )
        {
            // Out-of-range indexes give null instead of throwing.
            if (index < 0 || index >= Count)
                return null;

            ModelRelationshipInfo info = GetBucketContainingIndex (index);
            int pos = GetIndexOfBucketContainingIndex (index);
            if (info != null)
                {
                // The offset within the bucket is the flat index less the bucket's start. Buckets
                // of 2 and 3 with index 4 give bucket 1 at offset 4 - 2 = 2.
                ModelRelationshipInfoInstance holder = info.GetAt(index - m_infosHolder.GetStartIndex(pos));
                object referencedObject = InnerList [pos];
                // A null referenced object marks the reference as unresolved.
                return new QualifiedReference (referencedObject, holder.GetCLRObject<IModelRelationshipInfoHolder>(), referencedObject == null);
                }

            return null;
        }

        public IEnumerable<QualifiedReference> GetMembers()
        {
        // Entries are yielded bucket by bucket in inner-list order, the same order the flat
        // indexes use.
        for (int i = 0; i < InnerList.Count; i++)
            {
            ModelRelationshipInfo info = InnerList.GetModelRelationshipAt (i);
            if (info != null)
                {
                for (int j = 0; j < info.Count; j++)
                    {
                    ModelRelationshipInfoInstance holder = info.GetAt (j);
                    object referencedObject = InnerList [i];
                    yield return new QualifiedReference (referencedObject, holder.GetCLRObject<IModelRelationshipInfoHolder>(), referencedObject == null);
                    }
                }
            }
        }

        /// <summary>
        /// Removes the object referenced by the qualified reference at the given index position.
        /// </summary>
        /// <param name="index">The position.</param>
        public void RemoveAt
            (
            int index
            )
        {
            // Find out at which bucketed list the index is at
            int pos = GetIndexOfBucketContainingIndex (index);
            // The bucket is looked up before the snapshot is taken, and the snapshot is taken
            // before anything is removed, so it holds the earlier state.
            ModelRelationshipInfo info = InnerList.GetModelRelationshipAt (pos);
            // Add to the snapshot list because we're gonna remove the item
            AddToSnapshot();
            if (info != null)
                {
                // Remove and find out if there's anything left with the old list
                if (info.RemoveAt(index - m_infosHolder.GetStartIndex(pos)))
                    // if not then removehte empty list.
                    InnerList.RemoveAt (pos);
                }
        }

        /// <summary>
        /// Clears the list held in the QualifiedReference.
        /// </summary>
        public void Clear()
        {
            // We're gonna remove everything, so.
            AddToSnapshot();
            InnerList.Clear();
        }

        /// <summary>
        /// Inserts an element to the position given by the index.
        /// </summary>
        /// <param name="index">The position where the element is to be inserted.</param>
        /// <param name="interest">The interest to be stored.</param>
        public void Insert
            (
            int index,
            QualifiedReference interest
            )
        {
            // Take a snapshot, as with any manipulations of the collection to be recorded.
            AddToSnapshot();
            // Take the info located within the indexed element.
            ModelRelationshipInfo info = InnerList.GetModelRelationshipAt (index);
            // A slot with no info is left unchanged, but the snapshot has already been taken.
            if (info == null)
                return;

            // The object is inserted at that index with a new bucket that holds only this info.
            var newInfo = new ModelRelationshipInfo (false);
            newInfo.Add (interest.Holder.Info);
            InnerList.InsertAndSetProperties (index, interest.ReferencedObject, newInfo);
        }

        /// <summary>
        /// Add here a new QualifiedReference.
        /// </summary>
        /// <param name="interest">The QualifiedReference which is to be added.</param>
        public void Add
            (
            QualifiedReference interest
            )
        {
            // Take a snapshot, as with any manipulations of the collection to be recorded.
            AddToSnapshot();
            // Find a valid list item and see if it's there's anything already that is referenced by the same interest.
            int index = InnerList.IndexOf (interest.ReferencedObject);
            // if the qualified
            if (index == -1)
                {
                // An object seen for the first time gets a new bucket that holds only this info.
                var info = new ModelRelationshipInfo (false);
                info.Add (interest.Holder.Info);

                InnerList.AddAndSetProperties (interest.ReferencedObject, info);
                return;
                }

            // This is a bit hazardous, for the sake of adding simple scalars like ints and stringss, properly,
            // the list is assumed to return the same info only if that item is ideologically returned as the same object.
            ModelRelationshipInfo res = InnerList.GetModelRelationshipAt (index);
            if (res == null)
                return;

            // An object already present gets this info appended to its existing bucket rather than
            // a second slot.
            res.Add (interest.Holder.Info);
            InnerList.SetProperties (interest.ReferencedObject, res);
        }
        /// <summary>
        /// This method is what is invoked when a structuralchange is to be done on the object referenced by the qualified reference.
        /// QualifiedReferenceList takes care of preserving the task for both cases where adding and resetting values form the objects
        /// given to this list.
        /// </summary>
        /// <param name="entity">The entity which is to be replaced by the other entity.</param>
        /// <param name="newEntity">The entity which is gonna take the place</param>
        public void Replace
            (
            object entity,
            object newEntity
            )
        {
            // Add to snapshot since we gonna change this list's content.
            AddToSnapshot();
            // Find the position, this is the position where both the old entity and the new entity is to be tied to.
            int listIndex = InnerList.IndexOf (entity);

            if (listIndex == -1)
                return;
            // Invoke the possible relationships between the old entity to the new one could be established.
            ModelRelationshipInfo info = InnerList.GetModelRelationshipAt (listIndex);

            if (info == null)
                return;

            // The old entity is removed and the new one inserted at the same position with the
            // same bucket, so the order and all infos are kept.
            InnerList.RemoveAt (listIndex);
            InnerList.InsertAndSetProperties (listIndex, newEntity, info);
        }

        /// <summary>
        /// This method is invoked when the reference of an object is to be replaced by another object.
        /// </summary>
        /// <param name="reference">The reference to identify where the replacement is to be done.</param>
        /// <param name="newEntity">New object to be referenced.</param>
        public void ReplaceReferencedObject
            (
            QualifiedReference reference,
            object newEntity
            )
        {
            // Take a snapshot for the current inner list.
            AddToSnapshot();
            // Relocate the old reference.
            int listIndex = InnerList.IndexOf (reference.ReferencedObject);
            // The old object is assumed present; an index of -1 is not checked here.
            int relIdx = InnerList.GetModelRelationshipAt (listIndex).IndexOf (reference.Holder);

            // Remove the old thing
            if (InnerList.GetModelRelationshipAt (listIndex).RemoveAt (relIdx))
                {
                InnerList.RemoveAt (listIndex);
                }

            // Set the entity onthe reference object to be the new object
            reference.ReferencedObject = newEntity;

            // Add it all over again, with the new reference change and everything
            Add (reference);
        }

        /// <summary>
        /// This is the method to be invoked when an structural change is done to the subobjects.
        /// </summary>
        /// <param name="reference"></param>
        public void ReplaceQualifiedReference
            (
            QualifiedReference reference
            )
        {
            // Add to the snapshot since we gonna change the contents.
            AddToSnapshot();
            // Get the info in order to propagate changes down to everything else.
            int refInfoIndex = InnerList.IndexOf (reference.ReferencedObject);
            // The bucket is set back onto the same object, so the inner list sees it as changed.
            InnerList.SetProperties (reference.ReferencedObject, InnerList.GetModelRelationshipAt (refInfoIndex));
        }

        private void AddToSnapshot()
        {
            // Snapshots are only kept for BaseObjectList; other inner lists are changed without
            // one.
            var list = InnerList as BaseObjectList;
            if (list != null)
                list.CheckAndAddToSnapshot();
        }

        internal void SetAsDirty()
        {
            IListWithProperties list = InnerList;
        }

        private class InfoHolder
        {
            private QualifiedReferenceList m_list;
            public InfoHolder
                (
                QualifiedReferenceList list
                )
            {
                m_list = list;
            }

            /// <summary>
            /// Figures out the total count of the content of the whole list.
            /// </summary>
            public int TotalCount
            {
                get
                    {
                    int n = 0;
                    for (int i = 0; i < m_list.InnerList.Count; i++)
                        {
                        ModelRelationshipInfo relationshipInfo = m_list.InnerList.GetModelRelationshipAt (i);
                        // Every slot is expected to carry an info; a null one would fail here.
                        n += relationshipInfo.Count;
                        }
                    return n;
                    }
            }

            /// <summary>
            /// Figures out the index in the list where the given index is getting the object from.
            /// </summary>
            /// <param name="index"></param>
            /// <returns></returns>
            public int GetStartIndex
                (
                int index
                )
            {
                int n = 0;
                for (int i = 0; i < index; i++)
                    {
                    ModelRelationshipInfo relationshipInfo = m_list.InnerList.GetModelRelationshipAt (i);
                    n += relationshipInfo.Count;
                    }
                return n;
            }

            public int GetIndexOfBucketContainingIndex
                (
                int index
                )
            {
                int n = 0;

                // The loop runs to Count, the flat total, not the bucket count; it stops once the
                // running total passes the index. Buckets of 2 and 3 with index 2 give 0 + 2 <= 2,
                // then 2 + 3 > 2, so bucket 1.
                for (int i = 0; i < m_list.Count; i++)
                    {
                    ModelRelationshipInfo relationshipInfo = m_list.InnerList.GetModelRelationshipAt (i);

                    if (n + relationshipInfo.Count > index)
                        return i;
                    n += relationshipInfo.Count;
                    }

                // Returns -1 when the index is at or past the total.
                return -1;
            }
        }
    }
    }
