using System.IO;
using System.Reflection;

namespace BRIVABEX.Helpers
{
	internal sealed partial class AssemblyHelper
	{







		/// <summary>
		/// True when the named manifest resource exists in the calling part's assembly.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static bool IsResourceEmbedded(string resourcePath) 
		{
			Assembly thisExe;
			thisExe = System.Reflection.Assembly.GetCallingAssembly();
			System.IO.Stream file = thisExe.GetManifestResourceStream(resourcePath);
			return (file != null);
		}



	}
}
