/*
 * Exposes station equations held in a StationEquationCollectionBase as a .NET enumerable.
 * StationEquationCollection creates a StationEquationEnumerator around that base, resets it and
 * returns it. The enumerator then relays Current, MoveNext and Reset to the base, which owns the
 * position. Disposal releases nothing.
 */
using System;
using System.Collections.Generic;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;
using Bentley.RalmeNo.SDK;

namespace Bentley.RalmeNo.SDK
  {
 internal class StationEquationCollection : System.Collections.Generic.IEnumerable<global::Bentley.RalmeNo.GeometryModel.SDK.StationEquation>
   {
   ///<summary>Get the enumerator.</summary>
   public delegate global::Bentley.RalmeNo.SDK.StationEquationCollectionBase Generator ();
   private global::Bentley.RalmeNo.SDK.StationEquationCollectionBase m_col;
   /// <summary>
   /// Optional source of a fresh base for each enumeration; when it is non-null, GetEnumeratorExp
   /// uses it and skips Reset.
   /// </summary>
   private Generator m_generator;

   ///<summary>ctor.</summary>
   public StationEquationCollection (global::Bentley.RalmeNo.SDK.StationEquationCollectionBase col)
     {
     m_generator = null;
     m_col = col;
     }

   ///<summary>Create an enumerator to enumerate the geometry in this collection.</summary>
   public virtual System.Collections.Generic.IEnumerator<global::Bentley.RalmeNo.GeometryModel.SDK.StationEquation> GetEnumeratorExp ()
     {
     if (null != m_generator)
       return new global::Bentley.RalmeNo.SDK.StationEquationEnumerator (m_generator());

     // All enumerators from this collection share m_col, so calling GetEnumerator again resets any
     // enumeration already running over it.
     var enumerator = new global::Bentley.RalmeNo.SDK.StationEquationEnumerator (m_col);
     // Resetting here lets the same collection be enumerated repeatedly with foreach, each pass
     // starting from the base's reset position.
     enumerator.Reset();
     return enumerator;
     }
   ///<summary>Create an enumerator to enumerate the geometry in this collection.</summary>
   System.Collections.Generic.IEnumerator<global::Bentley.RalmeNo.GeometryModel.SDK.StationEquation> System.Collections.Generic.IEnumerable<global::Bentley.RalmeNo.GeometryModel.SDK.StationEquation>.GetEnumerator ()
     {
     return GetEnumeratorExp ();
     }
   ///<summary>Create an enumerator to enumerate the geometry in this collection.</summary>
   public virtual System.Collections.IEnumerator GetEnumerator ()
     {
     // Both GetEnumerator forms route through GetEnumeratorExp, so a change there affects generic
     // and non-generic callers alike.
     return GetEnumeratorExp ();
     }
   }

 internal class StationEquationEnumerator : System.Collections.Generic.IEnumerator<global::Bentley.RalmeNo.GeometryModel.SDK.StationEquation>
   {
   private global::Bentley.RalmeNo.SDK.StationEquationCollectionBase m_col;

   public unsafe StationEquationEnumerator
   (
   global::Bentley.RalmeNo.SDK.StationEquationCollectionBase col
   )
     {
     m_col = col;
     }

   global::Bentley.RalmeNo.GeometryModel.SDK.StationEquation System.Collections.Generic.IEnumerator<global::Bentley.RalmeNo.GeometryModel.SDK.StationEquation>.Current
     {
     get
       {
       return m_col.GetCurrent ();
       }
     }

   public virtual Object Current
     {
     // Casts to the generic interface so the object-typed Current returns the same GetCurrent
     // result.
     get { return ((System.Collections.Generic.IEnumerator<global::Bentley.RalmeNo.GeometryModel.SDK.StationEquation>)this).Current; }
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
   /// <summary>
   /// IDisposable support
   /// </summary>
   [HandleProcessCorruptedStateExceptions]
   protected virtual void Dispose ([MarshalAs(UnmanagedType.U1)] bool disposing)
     {
     }

   /// <summary>
   /// The Dispose(bool) it calls is empty, so disposing leaves the base collection usable by other
   /// enumerators.
   /// </summary>
   public unsafe void Dispose ()
     {
     Dispose (true);
     System.GC.SuppressFinalize (this);
     }
   }

  }
