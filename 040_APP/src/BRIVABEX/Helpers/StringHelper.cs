/*
 * Converts comma-separated text into Point and Rectangle values and flag strings into bool, peels
 * leading runs off a string held by the caller through ref parameters, matches names against '*'
 * patterns, and reads or writes whole text files. The parsers never throw: a bad or missing part
 * falls back to zero or to a default. The ref-splitting methods return the front they cut off and
 * leave the rest in the caller's variable, so calling them in turn walks a line token by token.
 * CompareFilename splits off extensions and passes both halves to the five-argument Compare, which
 * holds all of the wildcard logic.
 */
using System;
using System.Windows.Forms;
using System.Drawing;

namespace BRIVABEX.Helpers
{
	/// <summary>
	/// Summary description for StringHelper.
	/// </summary>
	internal class StringHelper
	{
		internal StringHelper()
		{
		}

		#region ToPoint()
		/// <summary>
		/// Reads "x,y" and parses each part on its own, so a missing or non-numeric part stays 0.
		/// For example, "5" gives (5,0), "a,7" gives (0,7), and null gives (0,0) because the outer
		/// catch takes the failed Split.
		/// </summary>
		internal static Point ToPoint(string xystring)
		{
			Point return_point = new Point(0,0);

			try
			{
				string[] coords = xystring.Split(',');
				
				try{return_point.X = int.Parse(coords[0]);}catch{}
				try{return_point.Y = int.Parse(coords[1]);}catch{}
			}
			catch
			{
			}

			return return_point;
		}
		#endregion
		#region ToRectangle()
		/// <summary>
		/// Reads "top,left,bottom,right" in that order and turns the edges into position and size.
		/// For example, "10,20,110,220" gives X=20, Y=10, Width=200, Height=100. An edge that fails
		/// to parse counts as 0, and bottom less than top or right less than left yields a negative
		/// size.
		/// </summary>
		internal static Rectangle ToRectangle(string rectangle_string)
		{
			Rectangle return_rectangle = new Rectangle(0,0,0,0);
			int top = 0;
			int left = 0;
			int bottom = 0;
			int right = 0;

			try
			{
				string[] coords = rectangle_string.Split(',');

				try{top = int.Parse(coords[0]);}catch{}
				try{left = int.Parse(coords[1]);}catch{}
				try{bottom = int.Parse(coords[2]);}catch{}
				try{right = int.Parse(coords[3]);}catch{}
			}
			catch
			{
			}

			try
			{
				return_rectangle = new Rectangle(left, top, (right-left), (bottom-top));
			}
			catch{}

			return return_rectangle;
		}
		#endregion
		#region ToBool()
		/// <summary>
		/// An empty string gives the default, and "1" and "0" map directly. Anything else goes to
		/// bool.Parse, which accepts "true" or "false" in any case; null and other text fail there
		/// and fall back to the default.
		/// </summary>
		internal static bool ToBool(string value_string, bool default_value)
		{

			if(value_string == ""){return default_value;}
			if(value_string == "1"){return true;}
			if(value_string == "0"){return false;}
			
			try
			{
				return bool.Parse(value_string);
			}
			catch
			{
			}

			return default_value;
		}
		#endregion

		#region SplitToFirstNonSpace()
		internal static string SplitToFirstNonSpace(ref string textline)
		{
			return SplitToFirstNonSpace(ref textline, 0);
		}
		/// <summary>
		/// Returns the front of textline up to the first non-space char at or after start, and
		/// leaves textline beginning at that char: "  ab" returns "  " and leaves "ab". Characters
		/// before start always go to the returned part. If no non-space char is found, the whole
		/// string is returned and textline becomes empty; null also ends as empty.
		/// </summary>
		internal static string SplitToFirstNonSpace(ref string textline, int start)
		{
			int i = 0;

			if(textline == null || textline.Length <= 0)
			{
				textline = "";
				return "";
			}

			for(i=start; i<textline.Length; i++)
			{
				if(textline[i] != ' ')
				{
					string ret_string = textline.Substring(0, i);
					textline = textline.Substring(i);
					
					return ret_string;
				}
			}

			string ret_string2 = textline;
			textline = "";

			return ret_string2;
		}
		#endregion
		#region SplitToFirstSpace()
		internal static string SplitToFirstSpace(ref string textline)
		{
			return SplitToFirstSpace(ref textline, 0);
		}
		/// <summary>
		/// Mirrors SplitToFirstNonSpace but cuts before the first space at or after start, and that
		/// space stays at the front of textline: "ab cd" returns "ab" and leaves " cd". Calling
		/// SplitToFirstNonSpace next drops those spaces before the next token.
		/// </summary>
		internal static string SplitToFirstSpace(ref string textline, int start)
		{
			int i = 0;

			if(textline == null || textline.Length <= 0)
			{
				textline = "";
				return "";
			}

			for(i=start; i<textline.Length; i++)
			{
				if(textline[i] == ' ')
				{
					string ret_string = textline.Substring(0, i);
					textline = textline.Substring(i);
					
					return ret_string;
				}
			}

			string ret_string2 = textline;
			textline = "";

			return ret_string2;
		}
		#endregion
		#region SplitToFirstNonWhiteSpace()
		internal static string SplitToFirstNonWhiteSpace(ref string textline)
		{
			return SplitToFirstNonWhiteSpace(ref textline, 0);
		}
		/// <summary>
		/// Same as SplitToFirstNonSpace, except that any char.IsWhiteSpace char, such as a tab or
		/// newline, counts as a gap, not only ' '.
		/// </summary>
		internal static string SplitToFirstNonWhiteSpace(ref string textline, int start)
		{
			int i = 0;

			if(textline == null || textline.Length <= 0)
			{
				textline = "";
				return "";
			}

			for(i=start; i<textline.Length; i++)
			{
				if(!(char.IsWhiteSpace(textline[i])))
				{
					string ret_string = textline.Substring(0, i);
					textline = textline.Substring(i);
					
					return ret_string;
				}
			}

			string ret_string2 = textline;
			textline = "";

			return ret_string2;
		}
		#endregion
		#region SplitToFirstWhiteSpace()
		internal static string SplitToFirstWhiteSpace(ref string textline)
		{
			return SplitToFirstWhiteSpace(ref textline, 0);
		}
		/// <summary>
		/// Same as SplitToFirstSpace but cuts at any whitespace char, so "a\tb" returns "a" and
		/// leaves "\tb".
		/// </summary>
		internal static string SplitToFirstWhiteSpace(ref string textline, int start)
		{
			int i = 0;

			if(textline == null || textline.Length <= 0)
			{
				textline = "";
				return "";
			}

			for(i=start; i<textline.Length; i++)
			{
				if(char.IsWhiteSpace(textline[i]))
				{
					string ret_string = textline.Substring(0, i);
					textline = textline.Substring(i);
					
					return ret_string;
				}
			}

			string ret_string2 = textline;
			textline = "";

			return ret_string2;
		}
		#endregion

		/// <summary>
		/// Creates or overwrites the file and writes the text plus a line terminator through
		/// WriteLine. Every exception is swallowed, so the caller gets no sign of failure;
		/// SaveToFile instead writes the text exactly and lets exceptions through.
		/// </summary>
		internal static void Save(string string_to_save, string fullfilepath)
		{
			
			try
			{
				System.IO.FileInfo file_info = new System.IO.FileInfo(fullfilepath);
				
				System.IO.StreamWriter streamwriter = file_info.CreateText();
				streamwriter.WriteLine(string_to_save);
				streamwriter.Flush();
				streamwriter.Close();
			}
			catch
			{
			}

		}

		/// <summary>
		/// Splits each name at its last dot into a name and an extension, then requires both halves
		/// to match under case-insensitive, untrimmed wildcard Compare. For example, "report.txt"
		/// against "*.TXT" matches, while "report" against "*.txt" fails because "" is compared to
		/// "TXT".
		/// </summary>
		internal static bool CompareFilename(string filename, string compareTo)
		{
			if(filename == null && compareTo == null) {return true;}
			if(filename == null || compareTo == null) {return false;}

			string yourfilename = "";
			string yourfilenameExt = "";
			int dotPos = filename.LastIndexOf(".");
			if(dotPos >= 0) 
			{
				yourfilenameExt = filename.Substring(dotPos);
				yourfilename = filename.Substring(0, dotPos);
			}
			else
			{
				yourfilename = filename;
			}
			yourfilenameExt = yourfilenameExt.TrimStart(new char[]{'.'});

			string compfilename = compareTo;
			string compfilenameExt = "";
			dotPos = compareTo.LastIndexOf(".");
			if(dotPos >= 0) 
			{
				compfilenameExt = compareTo.Substring(dotPos);
				compfilename = compareTo.Substring(0, dotPos);
			}
			else
			{
				compfilename = compareTo;
			}
			compfilenameExt = compfilenameExt.TrimStart(new char[]{'.'});

			// now need to compare testFilename to compfilename. If compfilename starts with * it will 
			//  match only the ending of the testFilename given

			if(compfilenameExt.Length<=0 && compfilename.EndsWith("*")) {compfilenameExt = "*";}

			// A pattern such as "rep*" with no dot has an empty extension, which was turned into
			// "*" above so that it matches names with any extension or none.
			if(Compare(yourfilenameExt, compfilenameExt, false, false, true) && Compare(yourfilename, compfilename, false, false, true))
			{
				return true;
			}

			return false;

		}

		internal static bool Compare(string in1, string in2)
		{
			return Compare(in1, in2, true, false, false);
		}
		internal static bool Compare(string in1, string in2, bool trim_both)
		{
			return Compare(in1, in2, trim_both, false, false);
		}
		internal static bool Compare(string in1, string in2, bool trim_both, bool case_sensitive)
		{
			return Compare(in1, in2, trim_both, case_sensitive, false);
		}
		/// <summary>
		/// Nulls match only each other. Trimming and upper-casing happen before any matching. The
		/// while loop runs at most once: every path inside it returns or breaks, and each break
		/// clears use_wildcards so that the plain equality test below decides.
		/// </summary>
		internal static bool Compare(string in1, string in2, bool trim_both, bool case_sensitive, bool use_wildcards)
		{
			// Can handle '*' wildcards in one of the two strings. If both contain a '*',
			//  they are compared as plain text.

			if(in1 == null)
			{
				if(in2 == null){return true;}
				return false;
			}
			else if(in2 == null)
			{
				return false;
			}

			if(trim_both)
			{
				in1 = in1.Trim();
				in2 = in2.Trim();
			}

			if(!case_sensitive)
			{
				in1 = in1.ToUpper();
				in2 = in2.ToUpper();
			}

			// Handle wildcards:
			while(use_wildcards)
			{

				int star_pos1 = in1.IndexOf("*");
				int star_pos2 = in2.IndexOf("*");

				if(star_pos1 < 0 && star_pos2 < 0){use_wildcards = false; break;}

				// Only one can contain wildcard:
				if(star_pos1 >= 0 && star_pos2 >= 0) {use_wildcards = false; break;}
				
				// At this point, only one should contain wildcard
				
				// Make sure wildcard string is in1. If wildcard string is in2, swap them
				if(star_pos2 >= 0)
				{
					// Swapping makes in1 the pattern, so the order of the arguments does not
					// matter.
					string temp = in1;
					in1 = in2;
					in2 = temp;
				}
				
				// Now do my wildcard compare:
				if(in1 == "*"){return true;}

				// The pieces between stars must appear in in2 from left to right without
				// overlapping, and the start and end checks anchor the first and last piece unless
				// the pattern begins or ends with '*'. For example, "A*C" against "ABC" finds "A"
				// at 0, then "C" at 2, and matches. "AB*BC" against "ABC" fails because "BC" is
				// searched for from index 2.
				string[] wilds = in1.Split(new char[]{'*'});

				if(!in1.StartsWith("*") && !in2.StartsWith(wilds[0])) {return false;}
				if(!in1.EndsWith("*") && !in2.EndsWith(wilds[wilds.Length-1])) {return false;}
				
				int pos_in_2 = 0;

				foreach(string wild in wilds)
				{
					// Leading, trailing or doubled stars produce empty pieces, which need no
					// search.
					if(wild == null || wild.Length <= 0){continue;}
					int find = in2.IndexOf(wild, pos_in_2);
					if(find < 0) {return false;}

					pos_in_2 = find + wild.Length;
				}

				return true;
			}

			if(!use_wildcards)
			{
				if(in1 == in2)
				{
					return true;
				}

				return false;
			}


			return true;
		}

		/// <summary>
		/// Creates or overwrites the file and writes the text as given, with no added newline;
		/// exceptions reach the caller.
		/// </summary>
		internal static void SaveToFile(string string_to_save, string textfile_fullpath)
		{
			System.IO.FileInfo file_info = new System.IO.FileInfo(textfile_fullpath);
			
			System.IO.StreamWriter streamwriter = file_info.CreateText();
			streamwriter.Write(string_to_save);
			streamwriter.Flush();
			streamwriter.Close();

		}

		/// <summary>
		/// Reads the whole file as text through OpenText with UTF-8 decoding; a missing file throws
		/// to the caller.
		/// </summary>
		internal static string ReadFromFile(string textfile_fullpath)
		{
			string ret_string = "";

			System.IO.FileInfo file_info = new System.IO.FileInfo(textfile_fullpath);
			
			System.IO.StreamReader textreader = file_info.OpenText();
			ret_string = textreader.ReadToEnd();
			textreader.Close();

			return ret_string;

		}

	}
}
