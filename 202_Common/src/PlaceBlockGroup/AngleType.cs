/*
 * Answers whether the userAngleType setting names the absolute, relative or perpendicular mode.
 * Each property lowercases the text and looks for its word anywhere in it, without regard to the
 * other two properties.
 */
using System;
using System.Linq;


namespace PlaceBlockGroup
{
    public static class AngleType
    {
        public static bool IsAbsolute
        {
            get
            {
                return Properties.Settings.Default.userAngleType.ToLower().Contains("absolute");
            }
        }

        public static bool IsRelative
        {
            get
            {
                return Properties.Settings.Default.userAngleType.ToLower().Contains("relative");
            }
        }

        public static bool IsPerpendicular
        {
            get
            {
                return Properties.Settings.Default.userAngleType.ToLower().Contains("perpendicular");
            }
        }

    }
}
