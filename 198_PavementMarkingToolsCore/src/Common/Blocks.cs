/*
 * Typed wrapper around CollectionBase for Block objects: the add, remove and insert methods pass
 * straight to the untyped list, and GetItem casts entries back.
 */
using Autodesk.AutoCAD.Geometry;
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace Common {
    public class Blocks : System.Collections.CollectionBase {
 
        public Block GetItem(int index) {
            return (Block)List[index];
        }

        public int Add(Block value) {
            return (List.Add(value));
        }

        public void Remove(Block value) {
            List.Remove(value);
        }

        public void Insert(int index, Block value) {
            List.Insert(index, value);
        }
        /// <summary>
        /// IndexOf compares with Equals, which Block does not override, so this finds only the same
        /// instance.
        /// </summary>
        public bool Contains(Block value) {
            return (List.IndexOf(value) >= 0);
        }
        /// <summary>
        /// Exact, case-sensitive match on Name; returns the first match, or null when there is
        /// none.
        /// </summary>
        public Block GetBlockByName(string value) {
            foreach (Block block in List) {
                if (block.Name == value)
                    return block;
            }
            return null;
        }
    }
}
