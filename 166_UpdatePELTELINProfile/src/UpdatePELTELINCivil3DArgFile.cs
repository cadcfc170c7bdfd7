/*
 * Replaces a hard-coded install path in a profile .arg file with a given base folder. The platform
 * picks which file under that folder is used. Its text is read whole, each listed case variant of
 * the old path is swapped for the escaped, upper-cased folder, and the file is overwritten.
 */
using System;
using System.IO;


namespace UpdatePELTELINProfile
{
    class UpdatePELTELINCivil3DArgFile

    {
        
        /// <summary>
        /// Verbatim strings, so each holds doubled backslashes that match the escaped paths in the
        /// file; string.Replace is case-sensitive, so each casing needs its own pattern.
        /// </summary>
        private static string pattern1 = @"c:\\peltelin2026.c3d\\";
        private static string pattern2 = @"c:\\PELTELIN2026.c3d\\";
	private static string pattern3 = @"c:\\PELTELIN2026.C3D\\";
	private static string pattern4 = @"C:\\peltelin2026.c3d\\";
        private static string pattern5 = @"C:\\PELTELIN2026.c3d\\";
	private static string pattern6 = @"C:\\PELTELIN2026.C3D\\";
        private static string C3DArgFilePath = @"\Support\Profiles\PELTELIN2026C3D.arg";
	private static string AcadArgFilePath = @"\Support\Profiles\PELTELIN2026Acad.arg";



   
 	public static void UpdateArgFile(string replacement, string platform)
        { 
            string text = "";
	    string file = "";
           
            // This is an exact, case-sensitive match, so any other value selects the Acad file.
            if (platform == "Civil3D")
	    {
		file = C3DArgFilePath;
	    }
	    else 
	    {
		file = AcadArgFilePath;
 	    }
            string FilePath = replacement + file;

	     using (StreamReader sr = new StreamReader(FilePath))
            {
                text = sr.ReadToEnd();
            }

	    // Doubles each backslash and adds a trailing separator so the replacement matches the escaped form used in the file,
	    // e.g. C:\Tools becomes C:\\Tools\\.
	    replacement = replacement.Replace("\\", "\\\\") + "\\\\";
            // Opening the writer truncates the file, so the read above must finish first.
            using (StreamWriter sw = new StreamWriter(FilePath))
            {
                string newText = text.Replace(pattern1, replacement.ToUpper());
		newText = newText.Replace(pattern2, replacement.ToUpper());
		newText = newText.Replace(pattern3, replacement.ToUpper());
		newText = newText.Replace(pattern4, replacement.ToUpper());
		newText = newText.Replace(pattern5, replacement.ToUpper());
		newText = newText.Replace(pattern6, replacement.ToUpper());
                sw.Write(newText);
            }
        }



    }
}
