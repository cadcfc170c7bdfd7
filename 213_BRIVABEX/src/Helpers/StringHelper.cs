/*
 * Compares strings with optional trimming, case folding and a small wildcard pattern language, and
 * reads, overwrites or appends whole text files. Compare normalizes both inputs and moves the
 * pattern to the left side. It then splits the pattern on '*' and passes each piece to
 * CompareSection, which consumes the matched part of the text and hands back the remainder for the
 * next piece. Pieces containing '/' go on to CompareSubSection, where a '#' between slashes stands
 * for digits; pieces anchored only at the end are matched by reversing both strings with
 * ReverseString. CompareFilename splits each name at its last dot and runs the wildcard comparison
 * on base names and extensions separately.
 */
using System;

namespace BRIVABEX.Helpers
{
	internal class StringHelper
	{
		internal StringHelper()
		{
		}

		#region string compare methods
		/// <summary>
		/// Returns true only when both the base names and the extensions match, compared
		/// case-insensitively with wildcards and no trimming. Null inputs count as empty, and
		/// Compare moves the wildcard side to the left whichever argument holds it.
		/// </summary>
		internal static bool CompareFilename(string filename, string compareTo)
		{
			// this proc compares the filename and compareto filenames.
			// the file extensions do not have to match.

			if (null == filename)
				filename = "";

			if (null == compareTo)
				compareTo = "";

			string leftExtension = "";
			string rightExtension = "";
			string leftFilename = filename;
			string rightFilename = compareTo;

			// Splits at the last dot, so "a.b.dgn" gives base "a.b" and extension "dgn"; a name
			// with no dot has an empty extension.
			int extensionIndex = filename.LastIndexOf(".");

			if (extensionIndex >= 0)
			{
				rightExtension = filename.Substring(extensionIndex);
				rightFilename = filename.Substring(0,extensionIndex);
			}
			else
			{
				rightFilename = filename;
			}

			rightExtension = rightExtension.TrimStart(new Char[] {'.'});

			extensionIndex = compareTo.LastIndexOf(".");

			if (extensionIndex >= 0)
			{
				leftExtension = compareTo.Substring(extensionIndex);
				leftFilename = compareTo.Substring(0,extensionIndex);
			}
			else
			{
				leftFilename = compareTo;
			}

			leftExtension = leftExtension.TrimStart(new Char[] { '.' });

			if(leftExtension.Length <= 0 && !compareTo.EndsWith(".") && leftFilename.EndsWith("*"))
			{ leftExtension = "*"; }		// so (45o7cc*.*) will match (45o7ccpn.dgn), only if it ends in asterisk period asterisk

			if (Compare(rightExtension, leftExtension, false, false, true)
				&& Compare(rightFilename, leftFilename, false, false, true))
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
		/// Returns false on any exception. With use_wildcards, '*' matches any run of characters
		/// and '/' marks slash sections handled by CompareSubSection; if both inputs or neither
		/// contain such a character, a plain equality test is used instead.
		/// </summary>
		internal static bool Compare(string in1, string in2, bool trim_both, bool case_sensitive, bool use_wildcards)
		{
			try
			{
				if(null == in1)
					in1 = "";			// ignore NULLs

				if(null == in2)
					in2 = "";			// ignore NULLs

				if(true == trim_both)
				{
					in1 = in1.Trim();
					in2 = in2.Trim();
				}

				if(false == case_sensitive)
				{
					// make everything upper case for comparison purposes
					in1 = in1.ToUpper();
					in2 = in2.ToUpper();
				}

				if(true == use_wildcards)
				{
					// make sure wildcard is on left, not right
					bool in1_has_wildcard = false;
					if(in1.IndexOf("*") >= 0 || in1.IndexOf("/") >= 0)
						in1_has_wildcard = true;

					bool in2_has_wildcard = false;
					if(in2.IndexOf("*") >= 0 || in2.IndexOf("/") >= 0)
						in2_has_wildcard = true;

					if(false == in1_has_wildcard && false == in2_has_wildcard)
					{
						use_wildcards = false;
						// just do regular compare
					}
					else if(true == in1_has_wildcard && true == in2_has_wildcard)
					{
						use_wildcards = false;
						// just do regular compare
					}
					else if(true == in2_has_wildcard)
					{
						// switch them so wildcard is on the left side
						string temp = in1;
						in1 = in2;
						in2 = temp;
					}
				}

				if(false == use_wildcards)
				{
					if (in1 == in2)
						return true;
					else
						return false;
				}
				else
				{
					// use wildcards to compare
					if(in1 == "*")
					{
						return true;
					}

					// Every non-empty piece between asterisks must match in order against the
					// shrinking remainder. Example: for pattern "AB*CD" against "ABXXCD", "AB" is
					// anchored at the start and leaves "XXCD", then "CD" is anchored at the end
					// and leaves "", so the result is true.
					string[] search_sections = in1.Split(new Char[] {'*'});

					bool left_asterisk;
					bool right_asterisk;

					int section_count = -1;
					foreach(string search_spec in search_sections)
					{
						section_count++;

						if(null != search_spec && search_spec.Length > 0)
						{
							// A piece is anchored at the start only if it is the first piece and
							// the pattern has no leading '*'; likewise it is anchored at the end
							// only as the last piece with no trailing '*'.
							left_asterisk = true;
							if(0 == section_count && false == in1.StartsWith("*"))
							{
								left_asterisk = false;
							}

							right_asterisk = true;
							if(search_sections.Length - 1 == section_count && false == in1.EndsWith("*"))
							{
								right_asterisk = false;
							}

							bool match = CompareSection(out in2, in2, search_spec, left_asterisk, right_asterisk);
							if(true == match)
							{
								if(false == right_asterisk)
								{
									if(in2.Length == 0)
									{
										return true;
									}
									else
										return false;
								}
								// if get match, but no right asterisk, in2 must be all used up.
								// keep checking until we go through all search sections
							}
							else
							{
								// match fails
								return false;
							}
						}
					}
				}
			}
			catch
			{
				return false;
			}
			// Reached when every piece matched and the last one was open to a trailing '*', e.g.
			// "AB*" against "ABC", or when the pattern holds only asterisks.
			return true;
		}

		/// <summary>
		/// Matches one asterisk-free piece and, on success, sets result_text to the text left after
		/// the match. Without '/', the anchor flags choose between a first-occurrence search, a
		/// suffix test, a prefix test or exact equality.
		/// </summary>
		private static bool CompareSection(out string result_text, string search_text, string search_spec, bool ASTERISK_LEFT, bool ASTERISK_RIGHT)
		{
			result_text = search_text;

			// no forward slashes included of "#" in search spec

			if(search_spec.IndexOf("/") < 0)
			{
				if(true == ASTERISK_LEFT)
				{
					int start_index = -1;
					if(true == ASTERISK_RIGHT)
					{
						start_index = search_text.IndexOf(search_spec);
					}
					else
					{
						if(true == search_text.EndsWith(search_spec))
							start_index = search_text.Length - search_spec.Length;
					}

					if(start_index >= 0)
					{
						start_index += search_spec.Length;
						if(start_index >= search_text.Length)
							result_text = "";
						else
							result_text = search_text.Substring(start_index);
						return true;
					}
					return false;
				}
				else if(true == ASTERISK_RIGHT)
				{
					if(true == search_text.StartsWith(search_spec))
					{
						if(search_spec.Length >= search_text.Length)
							result_text = "";
						else
							result_text = search_text.Substring(search_spec.Length);
						return true;
					}
					return false;
				}
				else
				{
					if(search_text == search_spec)
					{
						result_text = "";
						return true;
					}
					return false;
				}
			}

			// forward slashes included

			if(true == ASTERISK_LEFT)
			{
				if(true == ASTERISK_RIGHT)
				{
					// A floating piece with slashes is tried forward at each start offset,
					// dropping one leading character per attempt until a match succeeds or the
					// text runs out.
					while(search_text.Length > 0)
					{
						string result2;
						bool match2 = CompareSubSection(out result2, search_text, search_spec, 1, ASTERISK_RIGHT);
						if (match2)
						{
							result_text = result2;
							return true;
						}
						search_text = search_text.Substring(1);
					}
				}
				else	// ASTERISK_LEFT only
				{
					if(true == search_text.Length > 0)
					{
						// When the piece is anchored only at the end, direction -1 reverses both
						// strings so that the piece is matched against the tail of the text.
						bool match = CompareSubSection(out result_text, search_text, search_spec, -1, ASTERISK_RIGHT);
						if (match)
						{
							return true;
						}
					}
				}
			}
			else
			{	// no left asterisk
				if(true == ASTERISK_RIGHT)
				{
					if(search_text.Length > 0)
					{
						string result2;
						bool match2 = CompareSubSection(out result2, search_text, search_spec, 1, ASTERISK_RIGHT);
						if (match2)
						{
							result_text = result2;
							return true;
						}
					}
				}
				else
				{	// its ok if this is a 0-length string
					// Fully anchored pieces are tried even on empty text, where they fail unless
					// every slash part is empty.
					bool match = CompareSubSection(out result_text, search_text, search_spec, 1, ASTERISK_RIGHT);
					if (match)
					{
						return true;
					}
				}
			}

			return false;
		}

		/// <summary>
		/// Walks the slash-separated parts from index start. Parts at even positions are literals
		/// that must occur exactly at start, and a lone "#" at an odd position must be a digit;
		/// after a "#", further digits are skipped before the next literal. Example: "/#/A" against
		/// "12A" checks '1', skips '2', finds "A" at index 2 and ends with start 3, leaving "".
		/// </summary>
		private static bool CompareSubSection(out string result_text, string search_text, string search_spec, int direction, bool ASTERISK_RIGHT)
		{
			result_text = search_text;

			if(-1 == direction)
			{
				search_text = ReverseString(search_text);
				search_spec = ReverseString(search_spec);
			}

			string[] subsections = search_spec.Split(new Char[] {'/'});

			int start = 0;
			// Each part flips this flag, so it is true for the parts between slashes. Reversing a
			// spec with an even part count shifts every part by one position, and the starting
			// value compensates so the same parts stay tokens.
			bool slashesAreAsterisks = !(-1 == direction && subsections.Length % 2 == 0);
			bool pound_sign_found = false;
			foreach(string sub_spec in subsections)
			{
				slashesAreAsterisks = !slashesAreAsterisks;

				if(null != sub_spec && sub_spec.Length > 0)
				{
					if(start >= search_text.Length)
					{
						return false;
					}

					if(true == slashesAreAsterisks)
					{
						// skip through search_text until we match current spec
						if("#" == sub_spec)
						{
							// skip one spot forward if its a number
							char sub_text = search_text[start];
							if(sub_text >= '0' && sub_text <= '9')
							{
								start++;
								pound_sign_found = true;
								continue;
							}
							return false;
						}
						else
						{
							slashesAreAsterisks = false;
						}
					}

					while(true)
					{
						if(start >= search_text.Length)
						{
							return false;
						}

						int index = search_text.IndexOf(sub_spec, start);
						if(index == start)
						{
							pound_sign_found = false;
							start += sub_spec.Length;
							break;
						}
						else if(true == pound_sign_found)
						{
							// since pound sign means must be a number, bail if not number
							char sub_text = search_text[start];
							if(sub_text < '0' || sub_text > '9')
							{
								return false;
							}
							start++;
						}
						else
						{
							return false;
						}
					}
				}
			}

			if(1 == direction)
			{
				// in forward direction, trip any extra #'s
				if(true == pound_sign_found && false == ASTERISK_RIGHT)
				{
					// With no trailing asterisk, every digit after the last "#" is consumed, so
					// "A/#" matches all of "A123" and leaves no remainder.
					for(int i = start; i < search_text.Length; i++)
					{
						char sub_text = search_text[i];
						if(sub_text < '0' || sub_text > '9')
						{
							break;
						}
						start += direction;		// it was a number, so trim off another
					}
				}
			}

			if(start < 0 || start >= search_text.Length)
			{
				result_text = "";
			}
			else if(1 == direction)
			{
				result_text = search_text.Substring(start);
			}
			else
			{
				result_text = "";
			}

			return true;
		}

		/// <summary>
		/// Builds the reversal one character at a time; null gives "" and strings of length 0 or 1
		/// are returned unchanged.
		/// </summary>
		internal static string ReverseString(string in_string)
		{
			string work_string = "";

			try
			{
				if(null == in_string)
					return "";

				if(in_string.Length <= 1)
					return in_string;

				for(int i = in_string.Length - 1; i >= 0 ; i--)
				{
					work_string += in_string[i];
				}
			}
			catch
			{
			}

			// work_string now contains the input_string reversed

			return work_string;
		}

		#endregion

		#region file utilities
		/// <summary>
		/// Creates or overwrites the file with the text as given, adding no line ending; I/O
		/// exceptions reach the caller.
		/// </summary>
		internal static void SaveToFile(string string_to_save, string textfile_fullpath)
		{
			System.IO.FileInfo myf = new System.IO.FileInfo(textfile_fullpath);

			System.IO.StreamWriter swrt = myf.CreateText();
			swrt.Write(string_to_save);
			swrt.Flush();
			swrt.Close();
			swrt = null;
			myf = null;
		}

		/// <summary>
		/// Appends the text plus a line terminator, creating the file when it does not exist.
		/// </summary>
		internal static void AppendToFile(string string_to_save, string textfile_fullpath)
		{
			System.IO.FileInfo myf = new System.IO.FileInfo(textfile_fullpath);

			System.IO.StreamWriter swrt = myf.AppendText();
			swrt.WriteLine(string_to_save);
			swrt.Flush();
			swrt.Close();
			swrt = null;
			myf = null;
		}

		/// <summary>
		/// Returns the whole file as one string; OpenText throws when the file is missing.
		/// </summary>
		public static string ReadFromFile(string textfile_fullpath)
		{
			string result_string = "";

			System.IO.FileInfo myf = new System.IO.FileInfo(textfile_fullpath);
			System.IO.StreamReader srd = myf.OpenText();
			result_string = srd.ReadToEnd();
			srd.Close();
			srd = null;
			myf = null;

			return result_string;
		}
		#endregion
	}
}
