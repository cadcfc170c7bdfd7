/*
 * Static helpers for the calling assembly's embedded resources, for starting external programs and
 * for finding loaded assemblies on disk. Resource lookups match names case-insensitively and
 * swallow every exception, so a missing resource or a failed write gives no signal beyond an empty
 * string or an unwritten file.
 */
using System;
using System.IO;
using System.Reflection;
using System.Diagnostics;

namespace BRIVABEX.Helpers
{
   internal sealed partial class AssemblyHelper
   {
      /// <summary>
      /// NoInlining keeps this method in its own stack frame, so GetCallingAssembly returns the
      /// caller's assembly rather than the caller's caller.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
      internal static void SaveEmbeddedResource(String embeddedResourceName, String filepath)
      {
         try
         {
            // The resources are the calling part's own (this class is built once for several parts).
            Assembly myAssy = Assembly.GetCallingAssembly();
            string[] ress = myAssy.GetManifestResourceNames();
            foreach (string s in ress)
            {
               // Only the first matching name is written; the target file is created or
               // overwritten and the whole stream is read in one call.
               if (s.ToUpper() == embeddedResourceName.ToUpper())
               {
                  Stream stream = myAssy.GetManifestResourceStream(s);
                  BinaryReader br = new BinaryReader(stream);

                  FileStream fs = new FileStream(filepath, FileMode.Create);
                  BinaryWriter bw = new BinaryWriter(fs);
                  bw.Write(br.ReadBytes((int)stream.Length));
                  bw.Flush();
                  bw.Close();
                  fs.Close();
                  br.Close();
                  stream.Close();
                  break;
               }
            }
         }
         catch { }
      }


      /// <summary>
      /// Uses the same caller lookup as SaveEmbeddedResource; the resource is read as text with
      /// StreamReader's default UTF-8 decoding, and an empty string means not found or failed.
      /// </summary>
      [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
      internal static string GetEmbeddedResource(String embeddedResourceName)
      {
         try
         {
            // The resources are the calling part's own (this class is built once for several parts).
            Assembly myAssy = Assembly.GetCallingAssembly();
            string[] ress = myAssy.GetManifestResourceNames();
            foreach (string s in ress)
            {
               if (s.ToUpper() == embeddedResourceName.ToUpper())
               {
                  Stream stream = myAssy.GetManifestResourceStream(s);
                  StreamReader sr = new StreamReader(stream);
                  String embeddedResource = sr.ReadToEnd();
                  sr.Close();
                  stream.Close();
                  return embeddedResource;
               }
            }
         }
         catch { }

         return "";
      }

      /// <summary>
      /// With wait_for_exit the caller blocks until the program ends; start failures are not caught
      /// here.
      /// </summary>
      internal static void RunProgram(String program, String arguments, bool wait_for_exit)
      {
         Process p = new Process();
         p.EnableRaisingEvents = false;
         p.StartInfo.FileName = program;
         p.StartInfo.Arguments = arguments;
         p.Start();
         if (wait_for_exit) p.WaitForExit();
      }

      /// <summary>
      /// Takes the first loaded assembly whose simple name matches case-insensitively and returns
      /// its CodeBase folder, e.g. a code base URI for C:/Tools/x.dll gives C:\Tools; empty if
      /// nothing matches or the path cannot be resolved.
      /// </summary>
      internal static String GetAssemblyFolderPath(String assembly_name)
      {
         String result = "";
         AssemblyName assy_name;
         Assembly[] assemblies = AppDomain.CurrentDomain.GetAssemblies();

         foreach (Assembly assy in assemblies)
         {
            assy_name = assy.GetName();
            if (assy_name.Name.ToUpper() == assembly_name.ToUpper())
            {
               try
               {
                  String path = new Uri(assy_name.CodeBase).LocalPath;
                  FileInfo fi = new FileInfo(path);
                  result = fi.DirectoryName;
               }
               catch { }

               break;
            }
         }

         return result;
      }

      internal AssemblyHelper()
      {

      }

      /// <summary>
      /// Returns the assembly that defines the runtime type of this instance.
      /// </summary>
      internal Assembly GetAssembly()
      {
         Type type = this.GetType();
         return type.Assembly;
      }
   }
}
