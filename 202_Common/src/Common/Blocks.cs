/*
 * Typed wrapper over CollectionBase for Block objects. Each method casts to or forwards to the
 * untyped inner List. GetBlockByName returns the first block whose Name matches exactly, or null
 * when none does.
 */
using System.Collections;

namespace Common
{
    /// <summary>
    /// Base list class
    /// </summary>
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
        public bool Contains(Block value)
        {
            // IndexOf compares with Equals, so the result depends on how Block defines equality.
            return (List.IndexOf(value) >= 0);
        }

        public Block GetBlockByName(string value)
        {
            foreach (Block item in List)
            {
                if (item.Name == value)
                {
                    return item;
                }
            }

            return null;
        }
    }
}
