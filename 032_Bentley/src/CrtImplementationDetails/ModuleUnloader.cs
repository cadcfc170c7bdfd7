/*
 * Supports loading and unloading a C++ module inside a managed process. The two exception types
 * carry a load failure plus a second exception raised while handling it, print both in one framed
 * report, and serialize the second one next to the base data. ModuleUninitializer is a
 * lock-guarded stack of EventHandler callbacks. Its static constructor builds the single instance,
 * whose constructor subscribes one handler to both DomainUnload and ProcessExit, and that handler
 * runs every pushed callback under the same lock.
 */
using System;
using System.Collections;
using System.Runtime.CompilerServices;
using System.Security;

#pragma warning disable 1591  // doc comments

namespace CrtImplementationDetails
{
   [Serializable]
   class ModuleLoadException : System.Exception
      {
      public const string Nested = "A nested exception occurred after the primary exception that caused the C++ module to fail to load.\n";

      protected ModuleLoadException(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context){}

      public ModuleLoadException(System.String message, System.Exception innerException): base(message, innerException){}

      public ModuleLoadException(System.String message): base(message){}
      }

   [Serializable]
   class ModuleLoadExceptionHandlerException : ModuleLoadException
      {
      const string formatString = "\n{0}: {1}\n--- Start of primary exception ---\n{2}\n--- End of primary exception ---\n\n--- Start of nested exception ---\n{3}\n--- End of nested exception ---\n";
      System.Exception nestedException;

      /// <summary>
      /// Reads back the value that GetObjectData stores under the same "NestedException" key;
      /// renaming the key on either side breaks deserialization.
      /// </summary>
      protected ModuleLoadExceptionHandlerException(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context){nestedException = (System.Exception)info.GetValue("NestedException", typeof(System.Exception));}

      public ModuleLoadExceptionHandlerException(System.String message, System.Exception innerException, System.Exception nestedException): base(message, innerException){NestedException = nestedException;}

      public System.Exception NestedException
         {
         get
            {
            return nestedException;
            }

         set
            {
            nestedException = value;
            }
         }

      public override System.String ToString()
         {
         // A null message, inner or nested exception becomes an empty string, so String.Format
         // never receives null; the four arguments fill {0} to {3} as type, message, primary and
         // nested.
         return System.String.Format(formatString, GetType(), Message ?? System.String.Empty, InnerException != null ? InnerException.ToString() : System.String.Empty, NestedException != null ? NestedException.ToString() : System.String.Empty);
         }

      [System.Security.SecurityCritical]
      public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
         {
         base.GetObjectData(info, context);
         info.AddValue("NestedException", NestedException, typeof(System.Exception));
         }
      }

   class ModuleUninitializer : System.Collections.Stack                                         
      {
      static System.Object                  lock1 = new System.Object();
      internal static ModuleUninitializer   _ModuleUninitializer;

      [System.Security.SecuritySafeCritical]
      internal void                         AddHandler
      (
      System.EventHandler                       handler
      )
         {
         bool taken = false;

         System.Runtime.CompilerServices.RuntimeHelpers.PrepareConstrainedRegions();

         try
            {
            System.Runtime.CompilerServices.RuntimeHelpers.PrepareConstrainedRegions();

            // taken becomes true only once Monitor.Enter actually holds lock1, so the finally
            // block releases the lock only when it was acquired, even if Enter itself is
            // interrupted.
            System.Threading.Monitor.Enter(lock1, ref taken);

            // Prepares the handler for a constrained execution region now, so it can run during
            // unload without being prepared then.
            System.Runtime.CompilerServices.RuntimeHelpers.PrepareDelegate(handler);

            Push(handler);
            }

         finally
            {
            if (taken) System.Threading.Monitor.Exit(lock1);
            }
         }

      [System.Security.SecurityCritical]
      static ModuleUninitializer
         ()
         {
         _ModuleUninitializer = new ModuleUninitializer();
         }

      [System.Security.SecuritySafeCritical]
      ModuleUninitializer
         ()
         {
         System.EventHandler           handler = new System.EventHandler(SingletonDomainUnload);

         // The same delegate is attached to both events, so whichever of them fires runs the
         // pushed callbacks.
         System.AppDomain.CurrentDomain.DomainUnload += handler;
         System.AppDomain.CurrentDomain.ProcessExit += handler;
         }

      [System.Security.SecurityCritical]
      [System.Runtime.ConstrainedExecution.PrePrepareMethod]
      private void                           SingletonDomainUnload
      (
      System.Object                                 source,
      System.EventArgs                              arguments
      )
         {
         bool taken = false;

         System.Runtime.CompilerServices.RuntimeHelpers.PrepareConstrainedRegions();

         try
            {
            System.Runtime.CompilerServices.RuntimeHelpers.PrepareConstrainedRegions();

            System.Threading.Monitor.Enter(lock1, ref taken);

            // Enumerating a Stack yields the most recently pushed handler first, so callbacks run
            // in reverse order of AddHandler; an exception from one stops the rest, though finally
            // still releases the lock.
            foreach (System.EventHandler handler in this)
               handler(source, arguments);
            }

         finally
            {
            if (taken) System.Threading.Monitor.Exit(lock1);
            }
         }
      }
   } // namespace CrtImplementationDetails
