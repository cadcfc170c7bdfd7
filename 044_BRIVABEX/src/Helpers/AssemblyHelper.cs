using System.IO;
using System.Reflection;

namespace BRIVABEX.Helpers
{
	internal sealed class AssemblyHelper
	{
		internal AssemblyHelper()
		{
		}

		internal Assembly GetAssembly()
		{
			return Assembly.GetExecutingAssembly();
		}







		/// <summary>
		/// True when the named manifest resource exists in this assembly.
		/// </summary>
		internal static bool IsResourceEmbedded(string resourcePath) 
		{
			Assembly thisExe;
			thisExe = System.Reflection.Assembly.GetExecutingAssembly();
			System.IO.Stream file = thisExe.GetManifestResourceStream(resourcePath);
			return (file != null);
		}

		/// <summary>
		/// Reads a manifest resource as text; the name must match exactly, including namespace and
		/// folder parts.
		/// </summary>
		internal static string GetEmbeddedResource(string resourcePath)
		{
			Assembly thisExe;
			thisExe = System.Reflection.Assembly.GetExecutingAssembly();

			System.IO.Stream file = thisExe.GetManifestResourceStream(resourcePath);
			System.IO.StreamReader streamReader = new System.IO.StreamReader( file );
			string text = streamReader.ReadToEnd();

			return text;
		}


	}
}
