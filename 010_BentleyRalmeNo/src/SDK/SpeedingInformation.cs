/*
 * Adapts cursor objects to .NET enumeration so speed columns, speed limits, speed sections and
 * design speeds can be walked with foreach. SpeedColumnCollection hands out SpeedColumnEnumerator
 * instances, and each enumerator forwards Current, MoveNext and Reset straight to the cursor it
 * was built around, keeping no position of its own. The cursor holds the iteration state, so an
 * enumerator is only as independent as the cursor passed to it. Dispose does no cleanup, which
 * leaves the cursor's lifetime to whoever created it.
 */
using System;
using System.Collections.Generic;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;
using Bentley.RalmeNo.SDK;

namespace Bentley.RalmeNo.SDK
  {
 internal class SpeedColumnCollection : System.Collections.Generic.IEnumerable<global::Bentley.RalmeNo.GeometryModel.SDK.SpeedColumn>  
   {
   ///<summary>Get the enumerator.</summary>
   public delegate global::Bentley.RalmeNo.SDK.SpeedColumnCollectionCursor Generator ();
   private global::Bentley.RalmeNo.SDK.SpeedColumnCollectionCursor m_col;
   /// <summary>
   /// When set, each enumeration gets a new cursor from this delegate instead of sharing m_col.
   /// </summary>
   private Generator m_generator;

   ///<summary>ctor.</summary>
   public SpeedColumnCollection (global::Bentley.RalmeNo.SDK.SpeedColumnCollectionCursor col)
     {
     m_generator = null;
     m_col = col;
     }

   ///<summary>Create an enumerator to enumerate the geometry in this collection.</summary>
   public virtual System.Collections.Generic.IEnumerator<global::Bentley.RalmeNo.GeometryModel.SDK.SpeedColumn> GetEnumeratorExp ()
     {
     // The generator path returns without calling Reset and relies on the fresh cursor's own
     // starting position.
     if (null != m_generator)
       return new global::Bentley.RalmeNo.SDK.SpeedColumnEnumerator (m_generator());

     // Every enumerator built here wraps the same m_col object, so starting a second enumeration
     // resets the position that an earlier, unfinished enumerator is still reading from.
     var enumerator = new global::Bentley.RalmeNo.SDK.SpeedColumnEnumerator (m_col);
     // Reset runs before the enumerator is returned, so a foreach starts from the cursor's reset
     // position rather than wherever a previous pass stopped.
     enumerator.Reset();
     return enumerator;
     }
   ///<summary>Create an enumerator to enumerate the geometry in this collection.</summary>
   System.Collections.Generic.IEnumerator<global::Bentley.RalmeNo.GeometryModel.SDK.SpeedColumn> System.Collections.Generic.IEnumerable<global::Bentley.RalmeNo.GeometryModel.SDK.SpeedColumn>.GetEnumerator ()
     {
     return GetEnumeratorExp ();
     }
   ///<summary>Create an enumerator to enumerate the geometry in this collection.</summary>
   public virtual System.Collections.IEnumerator GetEnumerator ()
     {
     // The non-generic GetEnumerator returns the same generic enumerator, which also satisfies
     // IEnumerator.
     return GetEnumeratorExp ();
     }
   }

 internal class SpeedColumnEnumerator : System.Collections.Generic.IEnumerator<global::Bentley.RalmeNo.GeometryModel.SDK.SpeedColumn>
   {   
   private global::Bentley.RalmeNo.SDK.SpeedColumnCollectionCursor m_col;

   public unsafe SpeedColumnEnumerator
   (
   global::Bentley.RalmeNo.SDK.SpeedColumnCollectionCursor col
   )
     {
     // Keeps the cursor as given without resetting it; SpeedColumnCollection calls Reset itself
     // after construction.
     m_col = col;
     }
   /// <summary>
   /// IDisposable support
   /// </summary>
   [HandleProcessCorruptedStateExceptions]
   protected virtual void Dispose ([MarshalAs(UnmanagedType.U1)] bool disposing)
     {
     }

   /// <summary>
   /// Calls the empty Dispose(bool) and suppresses finalization; the cursor is not released here.
   /// </summary>
   public unsafe void Dispose ()
     {
     Dispose (true);
     System.GC.SuppressFinalize (this);
     }

   global::Bentley.RalmeNo.GeometryModel.SDK.SpeedColumn System.Collections.Generic.IEnumerator<global::Bentley.RalmeNo.GeometryModel.SDK.SpeedColumn>.Current
     {
     get
       {
       return m_col.GetCurrent ();
       }
     }

   /// <summary>
   /// The non-generic Current casts this to the generic interface, so both properties read the same
   /// cursor value through GetCurrent.
   /// </summary>
   public virtual Object Current
     {
     get { return ((System.Collections.Generic.IEnumerator<global::Bentley.RalmeNo.GeometryModel.SDK.SpeedColumn>)this).Current; }
     }

   public virtual void Reset ()
     {
     m_col.Reset ();
     }

   /// <summary>
   /// MoveNext returns the cursor's result directly, so the sequence ends when the cursor reports
   /// false.
   /// </summary>
   [return: MarshalAs(UnmanagedType.U1)]
   public virtual bool MoveNext () 
     {
     return m_col.MoveNext ();
     }
   }

 /// <summary>
 /// Same forwarding pattern as SpeedColumnEnumerator, over a speed limit cursor; nothing in this
 /// file resets it, so enumeration begins at whatever position the cursor already has.
 /// </summary>
 internal class SpeedLimitEnumerator : System.Collections.Generic.IEnumerator<global::Bentley.RalmeNo.GeometryModel.SDK.SpeedLimit>
   {   
   private global::Bentley.RalmeNo.SDK.SpeedLimitCollectionCursor m_col;

   public unsafe SpeedLimitEnumerator
   (
   global::Bentley.RalmeNo.SDK.SpeedLimitCollectionCursor col
   )
     {
     m_col = col;
     }
   /// <summary>
   /// IDisposable support
   /// </summary>
   [HandleProcessCorruptedStateExceptions]
   protected virtual void Dispose ([MarshalAs(UnmanagedType.U1)] bool disposing)
     {
     }

   public unsafe void Dispose ()
     {
     Dispose (true);
     System.GC.SuppressFinalize (this);
     }

   global::Bentley.RalmeNo.GeometryModel.SDK.SpeedLimit System.Collections.Generic.IEnumerator<global::Bentley.RalmeNo.GeometryModel.SDK.SpeedLimit>.Current
     {
     get
       {
       return m_col.GetCurrent ();
       }
     }

   public virtual Object Current
     {
     get { return ((System.Collections.Generic.IEnumerator<global::Bentley.RalmeNo.GeometryModel.SDK.SpeedLimit>)this).Current; }
     }

   public virtual void Reset ()
     {
     m_col.Reset ();
     }

   [return: MarshalAs(UnmanagedType.U1)]
   public virtual bool MoveNext () 
     {
     return m_col.MoveNext ();
     }
   }

 /// <summary>
 /// Speed section variant of the same pattern; Reset and MoveNext act on the given cursor, so two
 /// enumerators over one cursor move together.
 /// </summary>
 internal class SpeedSectionEnumerator : System.Collections.Generic.IEnumerator<global::Bentley.RalmeNo.GeometryModel.SDK.SpeedSection>
   {   
   private global::Bentley.RalmeNo.SDK.SpeedSectionCollectionCursor m_col;

   public unsafe SpeedSectionEnumerator
   (
   global::Bentley.RalmeNo.SDK.SpeedSectionCollectionCursor col
   )
     {
     m_col = col;
     }
   /// <summary>
   /// IDisposable support
   /// </summary>
   [HandleProcessCorruptedStateExceptions]
   protected virtual void Dispose ([MarshalAs(UnmanagedType.U1)] bool disposing)
     {
     }

   public unsafe void Dispose ()
     {
     Dispose (true);
     System.GC.SuppressFinalize (this);
     }

   global::Bentley.RalmeNo.GeometryModel.SDK.SpeedSection System.Collections.Generic.IEnumerator<global::Bentley.RalmeNo.GeometryModel.SDK.SpeedSection>.Current
     {
     get
       {
       return m_col.GetCurrent ();
       }
     }

   public virtual Object Current
     {
     get { return ((System.Collections.Generic.IEnumerator<global::Bentley.RalmeNo.GeometryModel.SDK.SpeedSection>)this).Current; }
     }

   public virtual void Reset ()
     {
     m_col.Reset ();
     }

   [return: MarshalAs(UnmanagedType.U1)]
   public virtual bool MoveNext () 
     {
     return m_col.MoveNext ();
     }
   }

 /// <summary>
 /// Design speed variant; Current calls GetCurrent on the cursor each time, so the value reflects
 /// the cursor's latest MoveNext.
 /// </summary>
 internal class DesignSpeedEnumerator : System.Collections.Generic.IEnumerator<global::Bentley.RalmeNo.GeometryModel.SDK.DesignSpeed>
   {   
   private global::Bentley.RalmeNo.SDK.DesignSpeedCollectionCursor m_col;

   public unsafe DesignSpeedEnumerator
   (
   global::Bentley.RalmeNo.SDK.DesignSpeedCollectionCursor col
   )
     {
     m_col = col;
     }
   /// <summary>
   /// IDisposable support
   /// </summary>
   [HandleProcessCorruptedStateExceptions]
   protected virtual void Dispose ([MarshalAs(UnmanagedType.U1)] bool disposing)
     {
     }

   public unsafe void Dispose ()
     {
     Dispose (true);
     System.GC.SuppressFinalize (this);
     }

   global::Bentley.RalmeNo.GeometryModel.SDK.DesignSpeed System.Collections.Generic.IEnumerator<global::Bentley.RalmeNo.GeometryModel.SDK.DesignSpeed>.Current
     {
     get
       {
       return m_col.GetCurrent ();
       }
     }

   public virtual Object Current
     {
     get { return ((System.Collections.Generic.IEnumerator<global::Bentley.RalmeNo.GeometryModel.SDK.DesignSpeed>)this).Current; }
     }

   public virtual void Reset ()
     {
     m_col.Reset ();
     }

   [return: MarshalAs(UnmanagedType.U1)]
   public virtual bool MoveNext () 
     {
     return m_col.MoveNext ();
     }
   }
  }
