/*
 * Matches file names against patterns and compares strings with optional trimming, case folding
 * and wildcards; it also reverses strings and reads or writes whole text files. CompareFilename
 * splits both names at the last dot and runs Compare on extension and name separately. Compare
 * splits a pattern on '*' and passes each piece in order to CompareSection, which consumes the
 * matched text and returns the rest. Pieces containing '/' go to CompareSubSection, where segments
 * between slashes alternate between literal text and "#", which matches digits; ReverseString lets
 * it match from the right end.
 */
using System;
using System.IO;

namespace BRIVABEX.Helpers
{
	internal class StringHelper
	{
		internal StringHelper()
		{
		}

		/// <summary>
		/// Nulls become "". A pattern without an extension whose name ends in '*' gets extension
		/// "*", so "DRAW*" matches "draw1.dgn". A pattern ending in "." keeps an empty extension,
		/// so it matches only names without one. Both parts are compared ignoring case, untrimmed,
		/// with wildcards.
		/// </summary>
		internal static bool CompareFilename(string filename, string compareTo)
		{
			if (filename == null) filename = "";
			if (compareTo == null) compareTo = "";
			//split out extension
			string name_only = "";
			string ext_only = "";
			int pos = filename.LastIndexOf(".");
			if (pos >= 0)
			{
				ext_only = filename.Substring(pos);
				name_only = filename.Substring(0, pos);
			}
			else name_only = filename;
			//get ext_only
			ext_only = ext_only.TrimStart(new char[] { '.' });


			//split out compareTo 
			string cext_only;
			string compareTo_name_only = compareTo;
			cext_only = "";
			pos = compareTo.LastIndexOf(".");
			if (pos >= 0)
			{
				cext_only = compareTo.Substring(pos);
				compareTo_name_only = compareTo.Substring(0, pos);
			}
			else compareTo_name_only = compareTo;
			//get cext_only
			cext_only = cext_only.TrimStart(new char[] { '.' });
			if (cext_only.Length <= 0)
			{
				if (compareTo.EndsWith(".") == false)
				{
					if (compareTo_name_only.EndsWith("*"))
					{
						cext_only = "*";
					}
				}
			}

			if (Compare(ext_only, cext_only, false, false, true)) //compare not case sensitive, with wildcards, no trim
			{
				if (Compare(name_only, compareTo_name_only, false, false, true)) return true;
			}


			return false;
		}

		internal static bool Compare(string in1, string in2)
		{
			return Compare(in1, in2, true, false, false); //trim, not case sensitive, no wildcards
		}
		internal static bool Compare(string in1, string in2, bool trim_both)
		{
			return Compare(in1, in2, trim_both, false, false); //not case sensitive, no wildcards
		}
		internal static bool Compare(string in1, string in2, bool trim_both, bool case_sensitive)
		{
			return Compare(in1, in2, trim_both, case_sensitive, false); //no wildcards
		}
		/// <summary>
		/// With wildcards, a string counts as a pattern when it contains '*' or '/'. If both
		/// strings or neither qualify, plain equality is used; otherwise the pattern is moved into
		/// in1. Example: "A*B" against "AXB" splits into "A" and "B". "A" must start the text,
		/// leaving "XB", and "B" must end it, leaving "", so it matches. Any exception returns
		/// false.
		/// </summary>
		internal static bool Compare(string in1, string in2, bool trim_both, bool case_sensitive, bool use_wildcards)
		{
			try
			{
				if (in1 == null) in1 = "";
				if (in2 == null) in2 = "";
				if (trim_both)
				{
					in1 = in1.Trim();
					in2 = in2.Trim();
				}
				if (case_sensitive == false)
				{
					in1 = in1.ToUpper();
					in2 = in2.ToUpper();
				}

				if (use_wildcards)
				{
					//XOR, as we only have one wildcard to one variable per comparison
					bool in1ind = false;
					bool in2ind = false;
					if (in1.IndexOf("*") >= 0 || in1.IndexOf("/") >= 0) in1ind = true;
					if (in2.IndexOf("*") >= 0 || in2.IndexOf("/") >= 0) in2ind = true;
					if (in1ind == false && in2ind == false)
					{
						use_wildcards = false;
					}
					else if (in1ind == true && in2ind == true)
					{
						use_wildcards = false;
					}
					else if (in2ind == true)
					{
						//put the wildcard var in1
						string s = in1;
						in1 = in2;
						in2 = s;
					}
				}

				if (use_wildcards == false)
				{
					//straight comparison
					if (in1 == in2) return true;
					return false;
				}

				if (in1 == "*") return true;


				//compare sections
				string[] strarray = in1.Split(new char[] { '*' });
				bool isleftwild;
				bool isrightwild;
				int ix = -1;
				foreach (string it in strarray)
				{
					ix++;
					if (it == null || it.Length <= 0) continue;

					isleftwild = true;
					// A piece is anchored on the left only when it is first and the pattern does
					// not start with '*'; the same holds on the right for the last piece.
					if (ix == 0 && in1.StartsWith("*") == false) isleftwild = false;

					isrightwild = true;
					if (ix == strarray.Length - 1 && in1.EndsWith("*") == false) isrightwild = false;

					if (CompareSection(out in2, in2, it, isleftwild, isrightwild) == false) return false;

					// A right-anchored last piece must consume all remaining text. Empty pieces
					// are skipped, so "A*" is matched by the right-floating "A" alone.
					if (isrightwild == false)
					{
						//if we haven't reached the end, wildcard not found, not a match
						if (in2.Length != 0) return false;
						break; //we passed compare section so we got a match
					}
				}
				return true;
			}
			catch { return false; }
		}

		/// <summary>
		/// Matches one '*'-free piece against the remaining text and outputs what is left after the
		/// match. Without '/', a piece floating on both sides takes its first occurrence, a
		/// left-floating piece must end the text, a right-floating piece must start it, and an
		/// anchored piece must equal it. With '/', a piece floating on both sides is tried at each
		/// start position in turn; a piece floating only on the left is matched in reverse from the
		/// end.
		/// </summary>
		private static bool CompareSection(out string result_text, string search_text, string search_spec, bool ASTERISK_LEFT, bool ASTERISK_RIGHT)
		{
			int match_pos;
			string strMatchText;
 
			result_text = search_text;

			if (search_spec.IndexOf("/") < 0)
			{
				if (ASTERISK_LEFT)
				{
					match_pos = -1;
					if (ASTERISK_RIGHT)
					{
						match_pos = search_text.IndexOf(search_spec);
					}
					else
					{
						if (search_text.EndsWith(search_spec))
						{
							match_pos = search_text.Length - search_spec.Length;
						}
					}
					if (match_pos >= 0)
					{
						match_pos += search_spec.Length;
						if (match_pos >= search_text.Length)
							result_text = "";
						else
							result_text = search_text.Substring(match_pos);
						return true;
					}
					return false;
				}
				else
				{
					if (ASTERISK_RIGHT)
					{
						if (search_text.StartsWith(search_spec))
						{
							if (search_spec.Length >= search_text.Length)
								result_text = "";
							else
								result_text = search_text.Substring(search_spec.Length);
							return true;
						}
						return false;
					}
					else
					{
						if (search_text == search_spec)
						{
							result_text = "";
							return true;
						}
						return false;
					}
				}
			}
			else
			{
				if (ASTERISK_LEFT)
				{
					if (ASTERISK_RIGHT)
					{
						while (search_text.Length > 0)
						{
							strMatchText = "";
							if (CompareSubSection(out strMatchText, search_text, search_spec, 1, ASTERISK_RIGHT))
							{
								result_text = strMatchText;
								return true;
							}
							search_text = search_text.Substring(1);
						}
					}
					else
					{
						if (search_text.Length > 0)
						{
							if (CompareSubSection(out result_text, search_text, search_spec, -1, ASTERISK_RIGHT))
								return true;
						}
					}
				}
				else
				{
					if (ASTERISK_RIGHT)
					{
						if (search_text.Length > 0)
						{
							strMatchText = "";
							if (CompareSubSection(out strMatchText, search_text, search_spec, 1, ASTERISK_RIGHT))
							{
								result_text = strMatchText;
								return true;
							}
						}
					}
					else
					{
						if (CompareSubSection(out result_text, search_text, search_spec, 1, ASTERISK_RIGHT))
							return true;
					}
				}
				return false;
			}
		}

		/// <summary>
		/// Segments between '/' alternate, starting with a literal. A "#" in the other slot matches
		/// one digit and lets the next literal skip further digits before matching. Example: "F/#/"
		/// on "F123" matches "F" and takes "1" for "#", then skips the empty last segment. Being
		/// unanchored on the right, it consumes "23", leaving "".
		/// </summary>
		private static bool CompareSubSection(out string result_text, string search_text, string search_spec, int direction, bool ASTERISK_RIGHT)
		{
			result_text = search_text;

			if (direction == -1)
			{
				search_text = ReverseString(search_text);
				search_spec = ReverseString(search_spec);
			}
			string[] strarray = search_spec.Split(new char[] { '/' });
			int text_ptr = 0;
			// Reversing the spec reverses the segment order, so for an even segment count the
			// starting parity is flipped to keep "#" in its digit slot.
			bool isMatchType = !(direction == -1 && strarray.Length % 2 == 0);
			bool MATCH_NUMBERS = false;
			foreach (string spec in strarray)
			{
				isMatchType = !isMatchType;
				if (spec == null || spec.Length == 0) continue; //This is a separator
				if (text_ptr >= search_text.Length) return false;
				if (isMatchType == true && spec == "#")
				{
					char c = search_text[text_ptr];
					if (c >= '0' && c <= '9')
					{
						text_ptr++;
						MATCH_NUMBERS = true;
						continue;
					}
					return false;
				}
				// After a literal the next segment is always read as a digit slot.
				isMatchType = false;
				bool matched = false;
				while (true)
				{
					if (text_ptr >= search_text.Length) return false;
					int match_pos = search_text.IndexOf(spec, text_ptr);
					if (match_pos == text_ptr)
					{
						MATCH_NUMBERS = false;
						text_ptr += spec.Length;
						matched = true;
						break;
					}
 
					//match fails, if last match was numbers, we will skip through numbers
					if (MATCH_NUMBERS == false) break;
					char c = search_text[text_ptr];
					if (c < '0' || c > '9') break;
					//continue skipping past numbers
					text_ptr++;
				}
				//did not match alphamatch, return false
				if (!matched) return false;
			}
			if (direction == 1)
			{
				if (MATCH_NUMBERS == true)
				{
					if (ASTERISK_RIGHT == false)
					{
						//check to see if we stopped on the last digit
						for (int ix = text_ptr; ix < search_text.Length; ix++)
						{
							char c = search_text[ix];
							if (c >= '0' && c <= '9')
							{
								text_ptr += direction;
								continue;
							}
							break; //break while.. we are done
						}
					}
				}
			}

			// In reverse the match covers the tail of the text, so nothing is left over and the
			// result is "".
			if (text_ptr < 0 || text_ptr >= search_text.Length) result_text = "";
			else
			{
				if (direction == 1)
				{
					//left to right matching
					result_text = search_text.Substring(text_ptr);
				}
				else
				{
					//right to left matching, strip it off
					result_text = "";
				}
			}
			return true;
		}


		/// <summary>
		/// Builds the reversed copy one character at a time; null gives "", and strings of length 0
		/// or 1 are returned as they are.
		/// </summary>
		internal static string ReverseString(string in_string)
		{
			string retVal = "";
			try
			{
				if (in_string == null) return "";
				if (in_string.Length <= 1) return in_string;

				for (int ix = in_string.Length - 1; ix >= 0; ix--)
				{
					retVal += in_string[ix];
				}
			}
			catch { }
			return retVal;
		}


		/// <summary>
		/// FileInfo.CreateText creates the file, or overwrites an existing one, and writes UTF-8
		/// text; errors reach the caller.
		/// </summary>
		internal static void SaveToFile(string string_to_save, string textfile_fullpath)
		{
			FileInfo fiOut = new FileInfo(textfile_fullpath);
			//save doc as up
			StreamWriter swOut = fiOut.CreateText();
			swOut.Write(string_to_save);
			swOut.Flush();
			swOut.Close();
			swOut = null;
			fiOut = null;
		}

		/// <summary>
		/// Reads the whole file as UTF-8 text; a missing file throws.
		/// </summary>
		internal static string ReadFromFile(string textfile_fullpath)
		{
			string ret = "";
			FileInfo fiOut = new FileInfo(textfile_fullpath);
			StreamReader swIn = fiOut.OpenText();
			ret = swIn.ReadToEnd();
			swIn.Close();
			swIn = null;
			fiOut = null;
			return ret;
		}
	}
}
