/*
 * Holds the program's full version and build label as a static string.
 */
namespace APP.Versioning {
	public class VersionInformation {
		public VersionInformation() { }
       
         public static string FullVersion = "Peltelin.XS.04.05.01 - build.2010.09.23.1830";  
  }//class
}//namespace
