using System;
using Bentley.InRoads.Sdk.Common;
using System.Collections.Generic;
using System.Collections;

namespace Bentley.InRoads.Sdk.Cogo
{
   /// <summary>
   /// Turnouts class which represents a turnout in a geometric project.
   /// </summary>
   public partial class Turnouts : Alignment
   {
      /// <summary>
      /// Turnout point types.
      /// </summary>
      public enum TurnoutPointEnum
      {
         /// <summary>
         /// Turnout theoretical point.
         /// </summary>
         TheoreticalPoint1 = 0,
         /// <summary>
         /// Turnout point 1.
         /// </summary>
         Point1 = 1,
         /// <summary>
         /// Turnout point 0
         /// </summary>
         Point0 = 2,
         /// <summary>
         /// Turnout point 2
         /// </summary>
         Point2 = 3,
         /// <summary>
         /// Turnout point 3
         /// </summary>
         Point3 = 4,
         /// <summary>
         /// Turnout point mainline location on layout line
         /// </summary>
         MainlineLLS = 5,
         /// <summary>
         /// Turnout point branch location on layout line
         /// </summary>
         BranchLLS = 6,
         /// <summary>
         /// Turnout shunt point
         /// </summary>
         ShuntPoint = 7,
         /// <summary>
         /// Turnout stock rail connection intersection point
         /// </summary>
         SNCIP = 8,
         /// <summary>
         /// Turnout switch nose connection point
         /// </summary>
         SNCNose = 9
      }

      /// <summary>
      /// Turnout types.
      /// </summary>
      public enum TurnoutTypeEnum
      {
         /// <summary>
         /// Single (tangent) turnout.
         /// </summary>
         Single = 0x0001,
         /// <summary>
         /// Double (curved) turnout.
         /// </summary>
         Double = 0x0002,
         /// <summary>
         /// Single (tangent) slip turnout.
         /// </summary>
         SingleSlip = 0x0004,
         /// <summary>
         /// Double slip (curved) turnout.
         /// </summary>
         DoubleSlip = 0x0008,
         /// <summary>
         /// Diamond crossing turnout.
         /// </summary>
         Diamond = 0x0010
      }

      /// <summary>
      /// Turnout heel identification.
      /// </summary>
      public enum TurnoutHeelEnum
      {
         /// <summary>
         /// First (forward) heel.
         /// </summary>
         First = 0,
         /// <summary>
         /// Second (backward) heel.
         /// </summary>
         Second = 1
      }

      /// <summary>
      /// Transforms the turnout geometry.
      /// </summary>
      /// <param name="rotationAngle">Rotation angle</param>
      /// <param name="xTranslation">x coordinate translation.</param>
      /// <param name="yTranslation">y coordinate translation.</param>
      /// <param name="zTranslation">z coordinate translation.</param>
      /// <param name="xScale">x-axis transform scale.</param>
      /// <param name="zScale">z-axis transform scale.</param>
      public void Transform(double rotationAngle, double xTranslation, double yTranslation, double zTranslation, double xScale, double zScale)
      {
         unsafe
         {
            // The engine's status is checked, so a failed transform throws.
            Error.CheckStandard(InRoadsSDKPort.scadSDK_cogoTransformTurnout(UnmanagedPointer, rotationAngle, xTranslation, yTranslation, zTranslation, xScale, zScale));
         }
      }

      /// <summary>
      /// Determines if this turnout has the specified heel.
      /// </summary>
      /// <param name="heel">The heel location to check.</param>
      /// <returns>Return TRUE if this turnout possesses the specified heel, 
      /// Returns false if the specified heel is invalid.</returns>
      public bool IsValidHeel(TurnoutHeelEnum heel)
      {
          unsafe
          {
              // The heel enum goes to the engine as 0 or 1.
              return Error.CheckBool(InRoadsSDKPort.scadSDK_cogoTurnoutHeelExists(UnmanagedPointer, (int)heel));
          }
      }

      /// <summary>
      /// Determines if a valid point exists for a given heel and point.
      /// </summary>
      /// <param name="heel">The heel location in use.</param>
      /// <param name="pointType">The point location in use.</param>
      /// <returns>Return TRUE if this point exists for the given 
      /// heel and point, otherwise returns FALSE</returns>
      public bool DoesPointExist(TurnoutHeelEnum heel, TurnoutPointEnum pointType)
      {
          unsafe
          {
              // Both enums are cast to int, so their values must match the engine's heel and point
              // codes.
              return Error.CheckBool(InRoadsSDKPort.scadSDK_cogoTurnoutPointExists(UnmanagedPointer, (int)heel, (int)pointType));
          }
      }
   }


   /// <summary>
   /// The collection of turnouts.
   /// </summary>
   public partial class TurnoutsCollection : IEnumerable
   {
      private List<Turnouts> Alignments;
      private unsafe ALGproject* ProjectPointer;

      #region Public Methods

      /// <summary>
      /// Deletes the specified turnout.
      /// </summary>
      /// <param name="turnout">The turnout being deleted.</param>
      public void Delete(Turnouts turnout)
      {
         unsafe
         {
            // The engine is updated first, then the turnout is dropped from a new cached list, so
            // a loop walking the old list goes on.
            Error.CheckStandard(InRoadsSDKPort.scadSDK_cogoRemoveTurnoutAlignment(ProjectPointer, turnout.UnmanagedPointer));
            Alignments = Alignments.FindAll(delegate(Turnouts t) { return t != turnout; });
         }
      }

      /// <summary>
      /// Sets the active turnout.
      /// </summary>
      public Turnouts Active
      {
         set
         {
            unsafe
            {
               Error.CheckStandard(InRoadsSDKPort.scadSDK_cogoSetActiveTurnout(value.UnmanagedPointer));
            }
         }
      }

      #endregion

      #region IEnumerable Members

      /// <summary>
      /// Return an IEnumerator over this collection.
      /// </summary>
      /// <returns>Returns an IEnumerator over this collection</returns>
      public virtual IEnumerator GetEnumerator()
      {
         // Walks the list captured at construction less the turnouts deleted through this
         // collection; turnouts added since are not in it.
         return Alignments.GetEnumerator();
      }

      #endregion


      /// <summary>
      /// Gets the number of Turnouts in this collection.
      /// </summary>
      public int Count
      {
         get
         {
            unsafe
            {
               // A live engine count that can differ from the cached list being enumerated.
               return InRoadsSDKPort.scadSDK_cogoCountNumberOfTurnouts(ProjectPointer);
            }
         }
      }

      /// <summary>
      /// Builds a TurnoutsCollection from the given project.
      /// </summary>
      /// <param name="parent">The project to iterate over</param>
      unsafe internal TurnoutsCollection(ALGproject* parent)
      {
         // We need a pointer to the unmanaged project to pass back when we need a converted project.
         ProjectPointer = parent;

         Alignments = new List<Turnouts>();

         UpdateTurnouts();
      }

      unsafe internal ALGproject* UnmanagedProjectPointer
      {
         get
         {
            return ProjectPointer;
         }
      }
   }
}
