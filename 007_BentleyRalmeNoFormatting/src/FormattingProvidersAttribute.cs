using System;

namespace Bentley.RalmeNo.Formatting
  {
  /// <summary>
  /// Class attribute for  formatting provider.
  /// </summary>
  [AttributeUsage(AttributeTargets.Class, Inherited = false, AllowMultiple = false)]
  public sealed class FormattingProvidersAttribute : CivilPlugInAttribute
    {
    }
  }
