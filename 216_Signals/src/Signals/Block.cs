/*
 * Defines a serializable block record, which carries an id, name, description, library path, level
 * and pay item, and a typed list of blocks. BlockDisplayMember builds display text from the
 * description (or the name) plus the id in parentheses. GetBlockByName returns the first block
 * whose Name matches exactly, or null when none does.
 */
namespace Signals

{

    [System.Serializable]

    public class Block

    {

        public string Id

        {

            get; set;

        } = null;



        public string Name { get; set; }

        public string Description { get; set; }



        public string LibraryFilePath

        {

            get; set;

        } = null;



        public string Level { get; set; }

        public PayItem payitem { get; set; }
        /// <summary>
        /// Uses Description unless it is null or whitespace, in which case Name is used, and then
        /// appends " (Id)" when Id is not blank. For example, Description "Pole" with Id "B1" gives
        /// "Pole (B1)". If both Description and Name are null, the result is just " (B1)".
        /// </summary>
        public string BlockDisplayMember

        {

            get

            {

                var myreturnstring = string.Empty;

                if (!string.IsNullOrWhiteSpace(Description) && !string.IsNullOrEmpty(Description))

                {

                    myreturnstring = Description;

                }

                else

                    myreturnstring = Name;

                if (!string.IsNullOrWhiteSpace(Id) && !string.IsNullOrEmpty(Id))

                {

                    myreturnstring = myreturnstring + " (" + Id + ")";

                }



                return myreturnstring;

            }

        }

    }



    public class Blocks : System.Collections.CollectionBase

    {

        public Block GetItem(int index)

        {

            return (Block)List[index];
        }





        public int Add(Block value)

        {

            return List.Add(value);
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
        /// IndexOf compares with Equals, which Block does not override, so only the same instance
        /// counts as contained.
        /// </summary>
        public bool Contains(Block value)

        {

            return List.IndexOf(value) >= 0;
        }

        public Block GetBlockByName(string value)

        {

            foreach (Block myblock in List)

            {

                if (myblock.Name == value)

                    return myblock;

            }



            return null;



        }

    }

}
