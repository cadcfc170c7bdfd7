// Stand-in for the host's EC name validation (Bentley.ECObjects.Schema.ECNameValidation): makes a name a legal EC name
// (letters, digits and underscores, not starting with a digit); other characters become "__x<hex>__".
using System.Text;

namespace Bentley.ECObjects.Schema
{
    public static class ECNameValidation
    {
        public static bool EncodeToValidName(ref string name)
        {
            if (string.IsNullOrEmpty(name)) return false;
            StringBuilder valid = new StringBuilder();
            for (int i = 0; i < name.Length; i++)
            {
                char c = name[i];
                if (char.IsLetter(c) || c == '_' || (char.IsDigit(c) && i > 0))
                    valid.Append(c);
                else
                    valid.Append("__x").Append(((int)c).ToString("X4")).Append("__");
            }
            bool changed = valid.ToString() != name;
            name = valid.ToString();
            return changed;
        }

        /// <summary>The same, the flag asking for the host's compact encoding of each character (the stand-in has one encoding).</summary>
        public static bool EncodeToValidName(ref string name, bool compact)
        {
            return EncodeToValidName(ref name);
        }
    }
}
