/*
 * Formats the version of the assembly holding VersionHelper as dotted text, either
 * major.minor.build or major.minor. The revision is never included.
 */
using System;
using System.Reflection;

namespace KeyMapPdf.BELTALOR.Helpers
{
  public class VersionHelper
  {
    public static string GetMajorMinorBuild()
    {
      Version V = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version;

      //Version: Major.Minor.Build.Revision
      //MajorMinorBuild:  Major.Minor.Build
      return String.Format("{0:0}.{1:0}.{2:0}", V.Major, V.Minor, V.Build);
    }

    public static string GetMajorMinor()
    {
      Version V = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version;

      //Version: Major.Minor
      return String.Format("{0:0}.{1:0}", V.Major, V.Minor);
    }
  }
}
