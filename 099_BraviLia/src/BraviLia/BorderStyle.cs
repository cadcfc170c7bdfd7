/*
 * Border shape choices, stored as explicit integers 0 to 2.
 */
namespace BraviLia
{
    public enum BorderStyle
    {
        None = 0,
        Rectangle = 1,
        Oval = 2
    }
}
