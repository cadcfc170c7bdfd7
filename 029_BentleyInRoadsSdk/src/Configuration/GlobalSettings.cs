using System;
using Bentley.InRoads.Sdk.Common;

namespace Bentley.InRoads.Sdk.Configuration
{
   /// <summary>
   /// Angular measurement formats.
   /// </summary>
   public enum AngularModeType
   {
      /// <summary>
      /// Azimuths measured from 0 at due south through +/180 at due north
      /// </summary>
      AzimuthFromSouth = 3,
      /// <summary>
      /// Azimuths measured from 0 at due north through +/- 180 at due south
      /// </summary>
      AzimuthFromNorth = 2,
      /// <summary>
      /// North/South Bearings with an east or west quadrant designation
      /// </summary>
      BearingsNorthOnly = 1,
      /// <summary>
      /// North/South Bearings with with north or south quadrant designation
      /// </summary>
      Bearings = 0
   }

   /// <summary>
   /// Common settings used thoughout the InRoads software.
   /// </summary>
   public abstract class GlobalSettings
   {
      /// <summary>
      /// Sets the grid factor
      /// </summary>
      public static double GridScaleFactor
      {
         set
         {
            // The setter only passes the value through; range checks, if any, happen in the
            // engine, and a failing status code is raised by Error.CheckStandard.
            Error.CheckStandard(InRoadsSDKPort.scadSDK_setGridScaleFactor(value));
         }
      }

      /// <summary>
      /// Sets the default horizontaland curve format to use when {defining} a new horizontal place by specifying angle and curve data
      /// </summary>
      public static HorizontalCurveType DefaultHorizontalCurveType
      {
         set
         {
            int curveTypeValue;
            // Only Chord and Arc map to engine codes 0 and 1; any other cast integer throws
            // ArgumentException.
            switch (value)
            {
               case HorizontalCurveType.Chord:
                  curveTypeValue = 0;
                  break;
               case HorizontalCurveType.Arc:
                  curveTypeValue = 1;
                  break;
               default:
                  throw new System.ArgumentException("");
            }
            Error.CheckStandard(InRoadsSDKPort.scadSDK_cogoSetHorizontalCurveType(curveTypeValue));
         }
      }

      /// <summary>
      /// Sets the default vertical curve format to use when defining a new vertical plan
      /// </summary>
      public static VerticalCurveType DefaultVerticalCurveType
      {
         set
         {
            int curveTypeValue;
            // Parabolic becomes 0 and Circular becomes 1; any other value throws before the engine
            // is called.
            switch (value)
            {
               case VerticalCurveType.Parabolic:
                  curveTypeValue = 0;
                  break;
               case VerticalCurveType.Circular:
                  curveTypeValue = 1;
                  break;
               default:
                  throw new System.ArgumentException("");
            }
            Error.CheckStandard(InRoadsSDKPort.scadSDK_cogoSetVerticalCurveType(curveTypeValue));
         }
      }

      /// <summary>
      /// Sets the positional tolerance
      /// </summary>
      public static double PositionalTolerance
      {
         set
         {
            Error.CheckStandard(InRoadsSDKPort.scadSDK_setPositionalTolerance(value));
         }
      }

      /// <summary>
      /// Sets the angular format from the AngularModeType default is bearings
      /// </summary>
      public static AngularModeType AngularMode
      {
         set
         {
            // The enum is cast directly, so its integer values must match the engine's angular
            // mode codes.
            Error.CheckStandard(InRoadsSDKPort.scadSDK_setAngularMode((int)value));
         }
      }

      /// <summary>
      /// Sets or gets the value of solution recognition for intersections, the default is finite
      /// </summary>
      public static bool IsIntersectionFinite
      {
         get
         {
            // Reads the current engine setting instead of caching it, so changes made elsewhere
            // are seen.
            return Error.CheckBool(InRoadsSDKPort.scadSDK_cogoIsFiniteIntersection());
         }
         set
         {
            int v;
            // Converts the bool to the 0 or 1 the engine call expects.
            if (!value)
            {
               v = 0;
            }
            else
            {
               v = 1;
            }
            Error.CheckStandard(InRoadsSDKPort.scadSDK_cogoSetIsFiniteIntersection(v));
         }
      }
   }
}
