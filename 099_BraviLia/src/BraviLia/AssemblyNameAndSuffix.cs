/*
 * Splits and rebuilds assembly names of the form name-NNN, where the suffix is a number from 1 to
 * 999 padded to three digits. ExtractFromString parses with a regex and falls back to an empty,
 * invalid instance. ToAssemblyNameString turns a valid pair back into the padded text and throws
 * otherwise.
 */
using System;
using System.Text.RegularExpressions;
using Common;

namespace BraviLia
{
    public class AssemblyNameAndSuffix
    {
        public string Name = string.Empty;
        /// <summary>
        /// -1 marks "no suffix" and fails IsSuffixWithinRange.
        /// </summary>
        public int Suffix = -1;

        public AssemblyNameAndSuffix()
        {
        }

        public AssemblyNameAndSuffix(string nameOnly, int suffixOnly)
        {
            Name = nameOnly;
            Suffix = suffixOnly;
        }

        public bool IsSuffixWithinRange()
        {
            return Suffix >= 1 && Suffix <= 999;
        }

        public bool IsValidAssemblyNameAndSuffix()
        {
            return Name != null && Name != string.Empty && IsSuffixWithinRange();
        }

        public string ToAssemblyNameString()
        {
            if (IsValidAssemblyNameAndSuffix())
            {
                // For example, "SGN" and 7 give "SGN-007".
                return $"{Name}-{Suffix.ToString().PadLeft(3, '0')}";
            }
            else
            {
                throw new Exception($"{SignsApp.GetCaller()}: Invalid assembly name and/or suffix. " + string.Format("\"Name = {0}, Suffix = {1}\"", Name, Suffix));
            }
        }

        public static AssemblyNameAndSuffix ExtractFromString(string name)
        {
            try
            {
                // The regex is unanchored and its first group is greedy, so the split is at the
                // last hyphen followed by three digits. "A-B-012" gives "A-B" and 12, and "A-1234"
                // gives "A" and 123.
                Regex re = new Regex("(.*)-(\\d{3})");// regular expression (regex)
                var match = re.Match(name);
                if (match.Success)
                {
                    string nameOnly = match.Groups[1].Value;
                    int suffixOnly = int.Parse(match.Groups[2].Value);
                    return new AssemblyNameAndSuffix(nameOnly, suffixOnly);
                }
                else
                {
                    LogUtility.LogError(SignsApp.GetCaller() + ": Match failed. Assembly name = " + name);
                }
            }
            catch (Exception ex)
            {
                LogUtility.LogEx(ex);
            }

            // Reached on a failed match or an exception; the empty name and -1 suffix fail
            // IsValidAssemblyNameAndSuffix.
            return new AssemblyNameAndSuffix();
        }
    }
}
