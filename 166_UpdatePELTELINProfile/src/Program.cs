/*
 * Passes the first two command-line arguments, a base folder and a platform name, to the arg-file
 * update.
 */
namespace UpdatePELTELINProfile
{
    class Program
    {
        static void Main(string[] args)
        {
            UpdatePELTELINCivil3DArgFile.UpdateArgFile(args[0], args[1]);

        }        
    }
}
