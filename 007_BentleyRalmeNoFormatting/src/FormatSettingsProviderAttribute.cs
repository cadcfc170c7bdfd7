/*
 * Plug-in marker attribute for classes, allowed once per class and not inherited by subclasses; it
 * carries no data.
 */
using System;
using Bentley.RalmeNo;

namespace Bentley.RalmeNo.Formatting
{
    [AttributeUsage(AttributeTargets.Class, Inherited = false, AllowMultiple = false)]
    public sealed class FormatSettingsProviderAttribute : CivilPlugInAttribute
    {
        public FormatSettingsProviderAttribute() : base()
        {
        }
    }
}
