// The alignment's name and the project loading QuaroLia reads (the other halves its callers need), over the native
// SDK (declared, bodiless, in this assembly's Module1).
using System.Runtime.CompilerServices;
using System.Security;
using Bentley.InRoads.Sdk;

namespace Bentley.InRoads.Sdk.Cogo
{
    public abstract partial class Alignment
    {
        /// <summary>The alignment's name in its project.</summary>
        public unsafe string Name
        {
            get { return new string(Module1.scadSDK_cogoAlignmentName(this.AlignmentPointer)); }
        }
    }

    public partial class ProjectCollection
    {
        /// <summary>Loads the alignment (geometry) file into a project of the engine and returns it.</summary>
        public unsafe Project LoadGeometryFile(string fileName, int p1, int p2)
        {
            char* name = (char*)System.Runtime.InteropServices.Marshal.StringToHGlobalUni(fileName).ToPointer();
            try
            {
                ALGproject* project = Module1.scadSDK_cogoLoadGeometryFile(name, p1, p2);
                if (project == null)
                    throw new System.IO.FileNotFoundException("The alignment file could not be loaded.", fileName);
                return new Project(project);
            }
            finally
            {
                System.Runtime.InteropServices.Marshal.FreeHGlobal((System.IntPtr)name);
            }
        }
    }
}

internal static partial class Module1
{
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe char* scadSDK_cogoAlignmentName(ALGalign* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe char* scadSDK_cogoAlignmentStyle(ALGalign* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern unsafe ALGproject* scadSDK_cogoLoadGeometryFile(char* p0, int p1, int p2);

    /// <summary>The alignment's style name (the second of its info slots).</summary>
    internal static unsafe string AlignmentStyle(ALGalign* alignment)
    {
        return new string(scadSDK_cogoAlignmentStyle(alignment));
    }
}
