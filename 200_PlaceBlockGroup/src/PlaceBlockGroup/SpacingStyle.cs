/*
 * Reports which spacing style the user chose by reading the userSpacingStyle setting on every
 * access, lowercasing it and testing it for a keyword. Because each property is an independent
 * substring test, several can be true at once and none may be true; a null setting throws
 * NullReferenceException.
 */
namespace PlaceBlockGroup
{
    public static class SpacingStyle
    {
        public static bool IsOnce
        {
            get
            {
                return Properties.Settings.Default.userSpacingStyle.ToLower().Contains("once");
            }
        }

        public static bool IsIncrement
        {
            get
            {
                return Properties.Settings.Default.userSpacingStyle.ToLower().Contains("increment");
            }
        }

        public static bool IsEndPoints
        {
            get
            {
                return Properties.Settings.Default.userSpacingStyle.ToLower().Contains("end points");
            }
        }

        /// <summary>
        /// Matches "even" anywhere in the text, so it is true for any style name that contains
        /// those four letters.
        /// </summary>
        public static bool IsEven
        {
            get
            {
                return Properties.Settings.Default.userSpacingStyle.ToLower().Contains("even");
            }
        }

        public static bool IsMaxSpacing
        {
            get
            {
                return Properties.Settings.Default.userSpacingStyle.ToLower().Contains("max spacing");
            }
        }

        public static bool IsVertex
        {
            get
            {
                return Properties.Settings.Default.userSpacingStyle.ToLower().Contains("each vertex");
            }
        }
    }
}
