/*
 * Compares strings with optional trimming, case folding and "*" wildcards, and compares file names
 * by matching root and extension separately. Throughout, null equals only null.
 */
using System;

namespace BRIVABEX.Helpers
{
	internal class StringHelper
	{
		internal StringHelper()
		{

		}

		internal static bool CompareFilename(string filename, string compareTo)
		{
			if (filename == null && compareTo == null) return true;
			if (filename == null || compareTo == null) return false;

			string root = "";
			string ext = "";
			// Splits at the last dot: "plan.v2.dgn" gives the root "plan.v2" and the extension
			// "dgn".
			int dot_pos = filename.LastIndexOf(".");
			if (dot_pos >= 0)
			{
				ext = filename.Substring(dot_pos);
				root = filename.Substring(0, dot_pos);
			}
			else
			{
				root = filename;
			}
			ext = ext.TrimStart(new char[] { '.' });
			
	
			string compRoot = compareTo;
			string compExt = "";
			dot_pos = compareTo.LastIndexOf(".");
			if (dot_pos >= 0)
			{
				compExt = compareTo.Substring(dot_pos);
				compRoot = compareTo.Substring(0, dot_pos);
			}
			else
			{
				compRoot = compareTo;
			}
			compExt = compExt.TrimStart(new char[] { '.' });
			// A pattern with no extension but a root ending in "*" matches any extension. For
			// example, "pl*" against "plan.dgn" compares "dgn" with "*" and "plan" with "pl*", and
			// both are true.
			if ((compExt.Length <= 0) && (compRoot.EndsWith("*"))) compExt = "*";

			// File name comparisons ignore case, do not trim and allow wildcards.
			if (Compare(ext, compExt, false, false, true) && Compare(root, compRoot, false, false, true)) return true;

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

		internal static bool Compare(string in1, string in2, bool trim_both, bool case_sensitive, bool use_wildcards)
		{
			if (in1 == null)
			{
				if (in2 == null)
				{
					return true;
				}
				else
				{
					return false;
				}
			}
			if (in2 == null)
			{
				return false;
			}

			if (trim_both)
			{
				in1 = in1.Trim();
				in2 = in2.Trim();
			}
			if (!case_sensitive)
			{
				in1 = in1.ToUpper();
				in2 = in2.ToUpper();
			}
			if (use_wildcards)
			{
				int wc1 = in1.IndexOf("*");
				int wc2 = in2.IndexOf("*");
				// Wildcards apply only when exactly one side has "*"; that side is moved into in1
				// so it serves as the pattern. If both sides or neither have one, the strings must
				// be equal.
				if (wc1 < 0 && wc2 < 0)
				{
					use_wildcards = false;
				}
				else if (wc1 >= 0 && wc2 >= 0)
				{
					use_wildcards = false;
				}
				else if (wc2 >= 0)
				{
					string temp = in1;
					in1 = in2;
					in2 = temp;
				}
			}
			if (!use_wildcards)
			{
				if (in1 == in2)
				{
					return true;
				}
				else
				{
					return false;
				}
			}
			else
			{
				if (in1 == "*")
				{
					return true;
				}
				// Pattern pieces must occur in order. For "A*C*E" against "ABCDE", "A" is anchored
				// at the start and "E" at the end, then A is found at 0, C at 2 and E at 4, so it
				// matches.
				string[] split_in1 = in1.Split(new char[] { '*' });
				if (!in1.StartsWith("*") && !in2.StartsWith(split_in1[0]))
				{
					return false;
				}
				if (!in1.EndsWith("*") && !in2.EndsWith(split_in1[split_in1.Length -1]))
				{
					return false;
				}
				int in2_pos = 0;
				foreach(string split in split_in1)
				{
					if (split != null && split.Length > 0)
					{
						int temp_pos = in2.IndexOf(split, in2_pos);
						if (temp_pos < 0) return false;
						in2_pos = temp_pos + split.Length;
					}
				}
				return true;
			}
		}
	}
}
