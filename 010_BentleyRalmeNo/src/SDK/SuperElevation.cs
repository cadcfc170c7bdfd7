/*
 * Wraps two kinds of collection wrapper, one for super elevations and one for their transitions,
 * so each can be walked with foreach. Each collection class builds a matching enumerator around
 * its wrapper, calls Reset and returns it. The enumerator keeps no index and forwards Current,
 * MoveNext and Reset to the wrapper, which holds the actual position. The element and transition
 * pairs have identical structure but share no state.
 */
using System;
using System.Collections.Generic;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;
using Bentley.RalmeNo.SDK;

namespace Bentley.RalmeNo.SDK
  {
 internal class SuperElevationCollection : System.Collections.Generic.IEnumerable<global::Bentley.RalmeNo.GeometryModel.SDK.SuperElevation>
   {
   ///<summary>Get the enumerator.</summary>
   public delegate global::Bentley.RalmeNo.SDK.SuperElevationCollectionWrapper Generator ();
   private global::Bentley.RalmeNo.SDK.SuperElevationCollectionWrapper m_col;
   /// <summary>
   /// Delegate that, when non-null, supplies a new wrapper for each enumerator in place of the
   /// shared m_col.
   /// </summary>
   private Generator m_generator;

   ///<summary>ctor.</summary>
   public SuperElevationCollection (global::Bentley.RalmeNo.SDK.SuperElevationCollectionWrapper col)
     {
     m_generator = null;
     m_col = col;
     }

   ///<summary>Create an enumerator to enumerate the geometry in this collection.</summary>
   public virtual System.Collections.Generic.IEnumerator<global::Bentley.RalmeNo.GeometryModel.SDK.SuperElevation> GetEnumeratorExp ()
     {
     if (null != m_generator)
       return new global::Bentley.RalmeNo.SDK.SuperElevationEnumerator (m_generator());

     // The enumerator receives m_col itself, so it and every other enumerator from this collection
     // advance the one wrapper.
     var enumerator = new global::Bentley.RalmeNo.SDK.SuperElevationEnumerator (m_col);
     // Reset is applied to the shared wrapper before it is handed out, so each new foreach starts
     // from the wrapper's reset position instead of where a previous pass ended.
     enumerator.Reset();
     return enumerator;
     }
   ///<summary>Create an enumerator to enumerate the geometry in this collection.</summary>
   System.Collections.Generic.IEnumerator<global::Bentley.RalmeNo.GeometryModel.SDK.SuperElevation> System.Collections.Generic.IEnumerable<global::Bentley.RalmeNo.GeometryModel.SDK.SuperElevation>.GetEnumerator ()
     {
     // The explicit generic GetEnumerator delegates to the virtual GetEnumeratorExp, so a subclass
     // override changes both forms.
     return GetEnumeratorExp ();
     }
   ///<summary>Create an enumerator to enumerate the geometry in this collection.</summary>
   public virtual System.Collections.IEnumerator GetEnumerator ()
     {
     return GetEnumeratorExp ();
     }
   }

 internal class SuperElevationTransitionCollection : System.Collections.Generic.IEnumerable<global::Bentley.RalmeNo.GeometryModel.SDK.SuperElevationTransition>
   {
   ///<summary>Get the enumerator.</summary>
   public delegate global::Bentley.RalmeNo.SDK.SuperElevationTransitionCollectionWrapper Generator ();
   private global::Bentley.RalmeNo.SDK.SuperElevationTransitionCollectionWrapper m_col;
   private Generator m_generator;

   ///<summary>ctor.</summary>
   public SuperElevationTransitionCollection (global::Bentley.RalmeNo.SDK.SuperElevationTransitionCollectionWrapper col)
     {
     m_generator = null;
     // Same storage as SuperElevationCollection, but for transitions; this wrapper is separate
     // from the super elevation wrapper.
     m_col = col;
     }

   ///<summary>Create an enumerator to enumerate the geometry in this collection.</summary>
   public virtual System.Collections.Generic.IEnumerator<global::Bentley.RalmeNo.GeometryModel.SDK.SuperElevationTransition> GetEnumeratorExp ()
     {
     if (null != m_generator)
       return new global::Bentley.RalmeNo.SDK.SuperElevationTransitionEnumerator (m_generator());

     // Transition enumeration follows the same shared-wrapper rule: a new enumerator resets the
     // one m_col for every caller.
     var enumerator = new global::Bentley.RalmeNo.SDK.SuperElevationTransitionEnumerator (m_col);
     enumerator.Reset();
     return enumerator;
     }
   ///<summary>Create an enumerator to enumerate the geometry in this collection.</summary>
   System.Collections.Generic.IEnumerator<global::Bentley.RalmeNo.GeometryModel.SDK.SuperElevationTransition> System.Collections.Generic.IEnumerable<global::Bentley.RalmeNo.GeometryModel.SDK.SuperElevationTransition>.GetEnumerator ()
     {
     return GetEnumeratorExp ();
     }
   ///<summary>Create an enumerator to enumerate the geometry in this collection.</summary>
   public virtual System.Collections.IEnumerator GetEnumerator ()
     {
     return GetEnumeratorExp ();
     }
   }

 internal class SuperElevationEnumerator : System.Collections.Generic.IEnumerator<global::Bentley.RalmeNo.GeometryModel.SDK.SuperElevation>
   {
   private global::Bentley.RalmeNo.SDK.SuperElevationCollectionWrapper m_col;

   public unsafe SuperElevationEnumerator
   (
   global::Bentley.RalmeNo.SDK.SuperElevationCollectionWrapper col
   )
     {
     // Keeps the reference as given; this class resets or advances the wrapper only through its
     // own Reset and MoveNext.
     m_col = col;
     }

   global::Bentley.RalmeNo.GeometryModel.SDK.SuperElevation System.Collections.Generic.IEnumerator<global::Bentley.RalmeNo.GeometryModel.SDK.SuperElevation>.Current
     {
     get
       {
       return m_col.GetCurrent ();
       }
     }

   public virtual Object Current
     {
     // Both Current properties end in the wrapper's GetCurrent, so their values cannot differ at
     // any moment.
     get { return ((System.Collections.Generic.IEnumerator<global::Bentley.RalmeNo.GeometryModel.SDK.SuperElevation>)this).Current; }
     }

   public virtual void Reset ()
     {
     m_col.Reset ();
     }

   [return: MarshalAs(UnmanagedType.U1)]
   public virtual bool MoveNext ()
     {
     // The result of the wrapper's MoveNext passes through unchanged; false ends a foreach loop.
     return m_col.MoveNext ();
     }
   /// <summary>
   /// IDisposable support
   /// </summary>
   [HandleProcessCorruptedStateExceptions]
   protected virtual void Dispose ([MarshalAs(UnmanagedType.U1)] bool disposing)
     {
     }

   /// <summary>
   /// Dispose(true) has an empty body, so disposing neither frees nor resets the wrapper.
   /// </summary>
   public unsafe void Dispose ()
     {
     Dispose (true);
     System.GC.SuppressFinalize (this);
     }
   }  

 internal class SuperElevationTransitionEnumerator : System.Collections.Generic.IEnumerator<global::Bentley.RalmeNo.GeometryModel.SDK.SuperElevationTransition>
   {
   private global::Bentley.RalmeNo.SDK.SuperElevationTransitionCollectionWrapper m_col;

   public unsafe SuperElevationTransitionEnumerator
   (
   global::Bentley.RalmeNo.SDK.SuperElevationTransitionCollectionWrapper col
   )
     {
     m_col = col;
     }

   global::Bentley.RalmeNo.GeometryModel.SDK.SuperElevationTransition System.Collections.Generic.IEnumerator<global::Bentley.RalmeNo.GeometryModel.SDK.SuperElevationTransition>.Current
     {
     get
       {
       // Reads the transition at the wrapper's current position; the enumerator adds no caching.
       return m_col.GetCurrent ();
       }
     }

   public virtual Object Current
     {
     get { return ((System.Collections.Generic.IEnumerator<global::Bentley.RalmeNo.GeometryModel.SDK.SuperElevationTransition>)this).Current; }
     }

   public virtual void Reset ()
     {
     m_col.Reset ();
     }

   [return: MarshalAs(UnmanagedType.U1)]
   public virtual bool MoveNext ()
     {
     // Advancing here moves the transition wrapper, and any other enumerator over the same wrapper
     // sees the move.
     return m_col.MoveNext ();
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
   }
  }
