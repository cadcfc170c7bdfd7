/*
 * Typed wrapper over CollectionBase that stores Block objects and finds them by position or by
 * name.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace Common
{
    public class Blocks : CollectionBase
    {
        public Block GetItem(int index)
        {
            return (Block)List[index];
        }

        public int Add(Block value)
        {
            return (List.Add(value));
        }

        public void Remove(Block value)
        {
            List.Remove(value);
        }

        public void Insert(int index, Block value)
        {
            List.Insert(index, value);
        }

        /// <summary>
        /// IndexOf compares with Equals, which Block does not override, so this matches only the
        /// very same instance.
        /// </summary>
        public bool Contains(Block value)
        {
            return (List.IndexOf(value) >= 0);
        }

        /// <summary>
        /// Returns the first block whose Name matches exactly, with case counted, or null when none
        /// does.
        /// </summary>
        public Block GetBlockByName(string value)
        {
            foreach (Block item in List)
                if (item.Name == value) return item;
            return null;
        }
    }
}
