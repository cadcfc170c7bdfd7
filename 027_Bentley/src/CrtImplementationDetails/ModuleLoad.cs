/*
 * Supplies the exception types raised when a C++ module fails to load, and a process-wide stack of
 * cleanup handlers run on unload. ModuleLoadExceptionHandlerException carries a nested exception
 * beside the primary inner one, serializes it under the NestedException key and prints both in
 * ToString. ModuleUninitializer is created once by its static constructor and subscribes to
 * DomainUnload and ProcessExit. When either event fires, it runs its pushed handlers under a
 * shared lock.
 */
namespace CrtImplementationDetails
{
    using System;
    using System.Collections;
    using System.Diagnostics.CodeAnalysis;
    using System.Runtime.CompilerServices;
    using System.Runtime.ConstrainedExecution;
    using System.Runtime.Serialization;
    using System.Security;
    using System.Threading;

    [Serializable]
    internal class ModuleLoadException : Exception
    {
        public const string Nested = "A nested exception occurred after the primary exception that caused the C++ module to fail to load.\n";

        protected ModuleLoadException(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }

        public ModuleLoadException(string message, Exception innerException)
            : base(message, innerException)
        {
        }

        public ModuleLoadException(string message)
            : base(message)
        {
        }
    }

    [Serializable]
    internal class ModuleLoadExceptionHandlerException : ModuleLoadException
    {
        private const string formatString = "\n{0}: {1}\n--- Start of primary exception ---\n{2}\n--- End of primary exception ---\n\n--- Start of nested exception ---\n{3}\n--- End of nested exception ---\n";

        protected ModuleLoadExceptionHandlerException(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            // Restores NestedException from the key GetObjectData writes, so a serialized and then
            // deserialized exception keeps both failures.
            string key;
            Type type = typeof(Exception);
            key = "NestedException";
            this.NestedException = (Exception) info.GetValue(key, type);
        }

        public ModuleLoadExceptionHandlerException(string message, Exception innerException, Exception nestedException)
            : base(message, innerException)
        {
            this.NestedException = nestedException;
        }

        public Exception NestedException { get; set; }

        /// <summary>
        /// Builds the same layout as formatString: type name and message, then the inner (primary)
        /// exception and the nested exception, each between start and end markers; any missing part
        /// becomes an empty string rather than null.
        /// </summary>
        public override string ToString()
        {
            string str3;
            string str4;
            if (base.InnerException != null)
            {
                str4 = base.InnerException.ToString();
            }
            else
            {
                str4 = string.Empty;
            }
            if (this.NestedException != null)
            {
                str3 = this.NestedException.ToString();
            }
            else
            {
                str3 = string.Empty;
            }
            object[] args = new object[4];
            string str2;
            string message;
            Type type = base.GetType();
            args[0] = type;
            if (base.Message != null)
            {
                message = base.Message;
            }
            else
            {
                message = string.Empty;
            }
            args[1] = message;
            if (str4 != null)
            {
                str2 = str4;
            }
            else
            {
                str2 = string.Empty;
            }
            args[2] = str2;
            // str4 is reused here for the nested text after its inner-exception value was already
            // stored in args[2].
            if (str3 != null)
            {
                str4 = str3;
            }
            else
            {
                str4 = string.Empty;
            }
            args[3] = str4;
            return string.Format("\n{0}: {1}\n--- Start of primary exception ---\n{2}\n--- End of primary exception ---\n\n--- Start of nested exception ---\n{3}\n--- End of nested exception ---\n", args);
        }

        [SecurityCritical]
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            Exception nestedException;
            Type type = typeof(Exception);
            nestedException = this.NestedException;
            // Stored with declared type Exception under NestedException, the key the serialization
            // constructor reads back.
            info.AddValue("NestedException", nestedException, type);
        }
    }

    /// <summary>
    /// The base Stack stores the handlers, so they run in reverse order of registration: the last
    /// one added runs first.
    /// </summary>
    internal class ModuleUninitializer : Stack
    {
        internal static ModuleUninitializer _ModuleUninitializer;

        [SecuritySafeCritical]
        internal void AddHandler(EventHandler handler)
        {
            bool lockTaken = false;
            // The handler is prepared ahead of time and pushed under the shared lock, so
            // registration cannot interleave with the unload loop.
            RuntimeHelpers.PrepareConstrainedRegions();
            try
            {
                RuntimeHelpers.PrepareConstrainedRegions();
                Monitor.Enter(@lock, ref lockTaken);
                RuntimeHelpers.PrepareDelegate(handler);
                base.Push(handler);
            }
            finally
            {
                if (lockTaken)
                {
                    Monitor.Exit(@lock);
                }
            }
        }

        [SecurityCritical]
        static ModuleUninitializer()
        {
            // The single instance is built when the type is first used, and its constructor
            // registers the unload hooks, so handlers added later are already covered.
            _ModuleUninitializer = new ModuleUninitializer();
        }

        [SecuritySafeCritical]
        private ModuleUninitializer()
        {
            // The same callback is subscribed to both domain unload and process exit, covering
            // either way the code can be torn down.
            AppDomain.CurrentDomain.DomainUnload += new EventHandler(this.SingletonDomainUnload);
            AppDomain.CurrentDomain.ProcessExit += new EventHandler(this.SingletonDomainUnload);
        }

        [SecurityCritical, PrePrepareMethod]
        private void SingletonDomainUnload(object source, EventArgs arguments)
        {
            bool lockTaken = false;
            RuntimeHelpers.PrepareConstrainedRegions();
            try
            {
                RuntimeHelpers.PrepareConstrainedRegions();
                Monitor.Enter(@lock, ref lockTaken);
                // Enumerating a Stack yields items from top to bottom without popping them, so
                // each handler stays on the stack after it runs.
                foreach (EventHandler handler in this)
                {
                    handler(source, arguments);
                }
            }
            finally
            {
                if (lockTaken)
                {
                    Monitor.Exit(@lock);
                }
            }
        }

        /// <summary>
        /// One static lock object guards both registration and the unload loop.
        /// </summary>
        private static object @lock = new object();
    }
}
