/*
 * Keeps a list as an ordered run of List<T> chunks plus a running count, and positions are counted
 * across the chunks in order. Every indexed read, write and removal goes through Locate, which
 * turns a list index into a chunk and an offset. Insert places the item in its chunk and splits
 * that chunk when it grows past ChunkSize. RemoveAt drops any chunk it empties, so no empty chunk
 * is left behind.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace Bentley.RalmeNo.Objects
    {
    /// <summary>
    /// A list kept in chunks of at most ChunkSize items, so a large list never needs one large block of memory (the
    /// inner list of ChunkyCollection). A chunk that fills up is split in two.
    /// </summary>
    public class ChunkyList<T> : IList<T>
        {
        /// <summary>
        /// Inserting into a full chunk gives it 4097 items. It then splits: 2048 stay and 2049 move
        /// to the next chunk.
        /// </summary>
        internal const int ChunkSize = 4096;

        private readonly List<List<T>> m_chunks = new List<List<T>> ();
        /// <summary>
        /// Equals the sum of the chunk sizes. The range checks in Insert and Locate read it instead
        /// of adding the chunks up.
        /// </summary>
        private int m_count;

        public int Count
            {
            get { return m_count; }
            }

        public bool IsReadOnly
            {
            get { return false; }
            }

        public T this[int index]
            {
            get
                {
                int offset;
                return m_chunks[Locate (index, out offset)][offset];
                }
            set
                {
                int offset;
                m_chunks[Locate (index, out offset)][offset] = value;
                }
            }

        public void Add (T item)
            {
            Insert (m_count, item);
            }

        public void Insert (int index, T item)
            {
            if (index < 0 || index > m_count)
                throw new ArgumentOutOfRangeException ("index");

            if (m_chunks.Count == 0)
                m_chunks.Add (new List<T> ());

            // An append (index equal to m_count) goes to the end of the last chunk, because Locate
            // rejects that index. An index on a chunk boundary lands at offset 0 of the later
            // chunk: with chunks of 3 and 5, index 3 gives chunk 1, offset 0.
            int chunkIndex = m_chunks.Count - 1;
            int offset = m_chunks[chunkIndex].Count;
            if (index < m_count)
                chunkIndex = Locate (index, out offset);

            List<T> chunk = m_chunks[chunkIndex];
            chunk.Insert (offset, item);
            if (chunk.Count > ChunkSize)
                {
                // The upper half moves to a new chunk right after this one.
                int half = chunk.Count / 2;
                m_chunks.Insert (chunkIndex + 1, chunk.GetRange (half, chunk.Count - half));
                chunk.RemoveRange (half, chunk.Count - half);
                }
            m_count++;
            }

        public void RemoveAt (int index)
            {
            int offset;
            int chunkIndex = Locate (index, out offset);
            m_chunks[chunkIndex].RemoveAt (offset);
            // Drops the chunk once it is emptied, which keeps every chunk non-empty.
            if (m_chunks[chunkIndex].Count == 0)
                m_chunks.RemoveAt (chunkIndex);
            m_count--;
            }

        public bool Remove (T item)
            {
            int index = IndexOf (item);
            if (index < 0)
                return false;
            RemoveAt (index);
            return true;
            }

        /// <summary>
        /// A hit inside a chunk becomes a list index by adding the sizes of the chunks before it,
        /// and the first match wins.
        /// </summary>
        public int IndexOf (T item)
            {
            int start = 0;
            foreach (List<T> chunk in m_chunks)
                {
                int found = chunk.IndexOf (item);
                if (found >= 0)
                    return start + found;
                start += chunk.Count;
                }
            return -1;
            }

        public bool Contains (T item)
            {
            return IndexOf (item) >= 0;
            }

        public void Clear ()
            {
            m_chunks.Clear ();
            m_count = 0;
            }

        public void CopyTo (T[] array, int arrayIndex)
            {
            foreach (List<T> chunk in m_chunks)
                {
                chunk.CopyTo (array, arrayIndex);
                arrayIndex += chunk.Count;
                }
            }

        public IEnumerator<T> GetEnumerator ()
            {
            foreach (List<T> chunk in m_chunks)
                foreach (T item in chunk)
                    yield return item;
            }

        IEnumerator IEnumerable.GetEnumerator ()
            {
            return GetEnumerator ();
            }

        /// <summary>
        /// Subtracts each chunk's size from index until the index falls inside one. With chunks of
        /// 2048 and 2049, index 3000 gives chunk 1, offset 952. The cost grows with the number of
        /// chunks.
        /// </summary>
        private int Locate (int index, out int offset)
            {
            if (index < 0 || index >= m_count)
                throw new ArgumentOutOfRangeException ("index");
            for (int i = 0; i < m_chunks.Count; i++)
                {
                if (index < m_chunks[i].Count)
                    {
                    offset = index;
                    return i;
                    }
                index -= m_chunks[i].Count;
                }
            throw new ArgumentOutOfRangeException ("index");
            }
        }
    }
