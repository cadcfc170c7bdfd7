using System;
using System.Collections.Generic;
using System.IO;
using System.Collections;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Bentley.InRoads.Sdk.Common;

namespace Bentley.InRoads.Sdk.Cogo
{
   /// <summary>
   /// Collection of geometric projects in the application
   /// </summary>
   public partial class ProjectCollection : IEnumerable<Project>
   {
      private List<Project> Projects;
      /// <summary>
      /// Projects is never filled in the constructor shown, so anything relying on it must populate
      /// it elsewhere.
      /// </summary>
      private static readonly ProjectCollection _Instance = new ProjectCollection();

      /// <summary>
      /// The geometric project to set as active
      /// </summary>
      public Project Active
      {
         set
         {
            unsafe
            {
               // The UnmanagedPointer getter throws if the project is no longer valid, before the
               // engine is asked to activate it.
               Error.CheckStandard(InRoadsSDKPort.scadSDK_cogoSetActiveProject(value.UnmanagedPointer));
            }
         }
      }

      #region IEnumerable Members

      /// <summary>
      /// Return an IEnumerator over this collection.
      /// </summary>
      /// <returns>Returns an IEnumerator over this collection</returns>
      public virtual IEnumerator GetEnumeratorOld()
      {
         // Calls the generic GetEnumerator, while the non-generic interface method calls back into
         // this one; the generic version must not call either of these, or the calls would
         // recurse.
         return this.GetEnumerator();
      }

      #endregion

      System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
      {
         return this.GetEnumeratorOld();
      }

      /// <summary>
      /// Gets the singleton instance.
      /// </summary>
      internal static ProjectCollection Instance
      {
         get
         {
            return ProjectCollection._Instance;
         }
      }

      private ProjectCollection()
      {
         Projects = new List<Project>();

      }
   }

   /// <summary>
   /// Project class which represents a geometric project
   /// </summary>
   public class Project
   {
      private unsafe ALGproject* ProjectPointer;

      /// <summary>
      /// Builds a managed project from the given unmanaged ProjectPointer
      /// </summary>
      /// <param name="projectPointer">Pointer to the project to initialize into a managed project instance</param>
      unsafe internal Project(ALGproject* projectPointer)
      {
         // Stores the pointer without checking it; each member checks validity again because the
         // engine can remove the project at any time.
         ProjectPointer = projectPointer;
      }

      /// <summary>
      /// Gets whether or not this project still exists in the eyes of the unmanaged application
      /// </summary>
      public unsafe bool IsValid
      {
         get
         {
            return Error.CheckBool(InRoadsSDKPort.scadSDK_cogoIsValidProjectPointer(ProjectPointer));
         }
      }



      /// <summary>
      /// Saves this geometric project to the specified alignment file
      /// </summary>
      /// <param name="filename">Alignment file to save</param>
      public void Save(string filename)
      {
         unsafe
         {
            ALGproject* tmpProjectPointer;
            System.IntPtr ptrFilename = System.Runtime.InteropServices.Marshal.StringToHGlobalUni(filename);
            void* lpFilename = ptrFilename.ToPointer();

            // The file name buffer is already allocated, so this throw leaks it.
            if (!Error.CheckBool(InRoadsSDKPort.scadSDK_cogoIsValidProjectPointer(ProjectPointer)))
            {
               throw new Exception("This project is invalid.");
            }
            tmpProjectPointer = ProjectPointer;
            // If the save fails, the exception skips the FreeHGlobal below.
            Error.CheckStandard(InRoadsSDKPort.scadSDK_cogoSaveProject((char*)lpFilename, tmpProjectPointer));
            System.Runtime.InteropServices.Marshal.FreeHGlobal(ptrFilename);
         }
      }

      /// <summary>
      /// Deletes this project
      /// </summary>
      public void Delete()
      {
         unsafe
         {
            if (!Error.CheckBool(InRoadsSDKPort.scadSDK_cogoIsValidProjectPointer(ProjectPointer)))
            {
               throw new Exception("This project is invalid.");
            }
            // After removal the pointer is stale; later calls fail the validity check and throw.
            Error.CheckStandard(InRoadsSDKPort.scadSDK_cogoRemoveProject(ProjectPointer));
         }
      }

      /// <summary>
      /// Transforms this project
      /// </summary>
      /// <param name="rotationAngle">Transformation rotation angle</param>
      /// <param name="xTranslation">Transformation x displacement</param>
      /// <param name="yTranslation">Transformation y displacement</param>
      /// <param name="zTranslation">Transformaiton z displacement</param>
      /// <param name="xScale">Transformation x scale</param>
      /// <param name="yScale">Transformation y scale</param>
      public void Transform(double rotationAngle, double xTranslation, double yTranslation, double zTranslation,
          double xScale, double yScale)
      {
         unsafe
         {
            if (!Error.CheckBool(InRoadsSDKPort.scadSDK_cogoIsValidProjectPointer(ProjectPointer)))
            {
               throw new Exception("This project is invalid.");
            }

            // Arguments go to the engine in this exact order; swapping the scale or translation
            // values changes the result without any error.
            Error.CheckStandard(InRoadsSDKPort.scadSDK_cogoTransformProject(ProjectPointer, rotationAngle, xTranslation, yTranslation, zTranslation, xScale, yScale));
         }
      }


      /// <summary>
      /// Gets the horizontal alignments contained in this project
      /// </summary>
      public HorizontalAlignmentCollection HorizontalAlignments
      {
         get
         {
            unsafe
            {
               if (!Error.CheckBool(InRoadsSDKPort.scadSDK_cogoIsValidProjectPointer(ProjectPointer)))
               {
                  throw new Exception("This project is invalid.");
               }
               // The collection keeps the raw pointer, so it can go stale if the project is
               // removed later.
               return new HorizontalAlignmentCollection(ProjectPointer);
            }

         }
      }

      /// <summary>
      /// Gets the turnouts contained in this project
      /// </summary>
      public TurnoutsCollection Turnouts
      {
         get
         {
            unsafe
            {
               if (!Error.CheckBool(InRoadsSDKPort.scadSDK_cogoIsValidProjectPointer(ProjectPointer)))
               {
                  throw new Exception("This project is invalid.");
               }
               return new TurnoutsCollection(ProjectPointer);
            }
         }
      }

      /// <summary>
      /// Gets the Cogo points contained in this project
      /// </summary>
      public CogoPointBuffer CogoPoints
      {
         get
         {
            unsafe
            {
               if (!Error.CheckBool(InRoadsSDKPort.scadSDK_cogoIsValidProjectPointer(ProjectPointer)))
               {
                  throw new Exception("This project is invalid.");
               }
               return new CogoPointBuffer(ProjectPointer);
            }
         }
      }

      /// <summary>
      /// Gets the alignment version of the given file.
      /// </summary>
      /// <param name="filename">The file to examine</param>
      /// <returns>The alignment file version for the provided file</returns>
      public static AlignmentFileVersion GetFileVersion(string filename)
      {
         unsafe
         {
            // Checks that the file exists first, so a missing file gives a clear error instead of
            // an engine version code.
            if (!File.Exists(filename))
            {
               throw new Exception("The file [" + filename + "] does not exist.");
            }
            System.IntPtr ptrFilename = System.Runtime.InteropServices.Marshal.StringToHGlobalUni(filename);
            MISAVANFileVersion alignmentFileType = InRoadsSDKPort.scadSDK_cogoGetMisavanFileVersion((char*)ptrFilename.ToPointer());
            System.Runtime.InteropServices.Marshal.FreeHGlobal(ptrFilename);
            // A direct cast; engine codes must match AlignmentFileVersion's values, and unmatched
            // codes become unnamed enum values.
            return (AlignmentFileVersion)alignmentFileType;
         }
      }

      /// <summary>
      /// Clears the 'Modified' flag on the ALGproject instance.
      /// </summary>
      public void ClearModified()
      {
         unsafe
         {
            if (!Error.CheckBool(InRoadsSDKPort.scadSDK_cogoIsValidProjectPointer(ProjectPointer)))
            {
               throw new Exception("This project is invalid.");
            }
            Error.CheckStandard(InRoadsSDKPort.scadSDK_cogoClearProjectModified(ProjectPointer));
         }
      }
      #region helpers

      internal unsafe ALGproject* UnmanagedPointer
      {

         get
         {
            if (!Error.CheckBool(InRoadsSDKPort.scadSDK_cogoIsValidProjectPointer(ProjectPointer)))
            {
               throw new Exception("This project is invalid.");
            }
            // Every internal consumer goes through this check, so a removed project throws here
            // instead of reaching the engine.
            return ProjectPointer;

         }
         set
         {
            // The setter skips the validity check, so any pointer, including null, can be stored.
            ProjectPointer = value;
         }
      }

      #endregion

      /// <summary>
      /// The types of alignment files that can/could be loaded
      /// </summary>
      public enum AlignmentFileVersion
      {
         /// <summary>
         /// Unknown alignment file format
         /// </summary>
         Unknown = 0,
         /// <summary>
         /// Obsolete projects
         /// </summary>
         Obsolete = 1,
         /// <summary>
         /// 8.2 - 8.5 prior to the introduction of project replication rates
         /// </summary>
         Version82to85 = 2,
         /// <summary>
         /// 8.7 - 8.9
         /// </summary>
         Version87to89 = 3,
         /// <summary>
         /// 8.11.5 (pre V8.1 note this output could not read in 8.1.1
         /// </summary>
         Version8115 = 4,
         /// <summary>
         /// 8.11.7
         /// </summary>
         Version8117 = 5
      }
   }
}
