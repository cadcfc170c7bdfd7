// StringHelper.NextToken, from 076's copy of the helpers (043's StringHelper, built here, lacks it).
namespace BELTALOR.Helpers
{
    internal partial class StringHelper
    {
        /// <summary>
        /// Returns the next token starting at index and moves index past it. Each delimiter
        /// character is returned as its own single-character token, and null is returned at the end
        /// of text.
        /// </summary>
        internal static string NextToken(ref int index, ref string text, ref string delims)
        {
            int tkn_length = -1;

            for (int pos = index; pos < text.Length; pos++)
            {
                // Determine what state we are in.
                // If we're in a token, keep going until we hit
                // a delimiter - Return the token.
                // If we're in a delimiter (and not token), keep going
                // until we're at a non-delimiter (and set the token
                // start farther along)

                if (!delims.Contains(text[pos].ToString()))
                {
                    // Not a delimiter!
                    if (tkn_length == -1)
                    {
                        // Not in a token... this is the start!
                        index = pos;
                        tkn_length = 1;
                    }
                    else
                    {
                        // in a token, therefore we're now one character longer!
                        tkn_length++;
                    }
                }
                else
                {
                    // Is a delimiter... if we're in a token, we stop.
                    if (tkn_length >= 0)
                    {
                        // we're in a token, so we're now done!
                        int start = index;
                        index += tkn_length;
                        return text.Substring(start, tkn_length);
                    }
                    else
                    {
                        // not in a token, therefore entering a delimiter!
                        index = pos + 1;  // Start on next character.
                        return text[pos].ToString();
                    }
                }
            }

            if (tkn_length >= 0)
            {
                // end of string, but we were in a token!  Return what's left in the string.
                int start = index;
                index += tkn_length;
                return text.Substring(start, tkn_length);
            }
            return null;
        }
    }
}
