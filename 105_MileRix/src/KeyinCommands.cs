/*
 * Static keyin handlers; DrawShape fetches the add-in instance stored at load and asks it to draw
 * a shape.
 */
namespace MileRix
    {
    class KeyinCommands
        {
        #region TestKeyins

        
        public static void CommandKeyin(string unparsed)
            {
            }


        public static void DrawShape(string unparsed)
            {

            MileRix testClass = MileRix.Instance();
            testClass.drawShape();
            }
        #endregion
        }

    }
