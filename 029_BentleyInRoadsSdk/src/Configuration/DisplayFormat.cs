namespace Bentley.InRoads.Sdk.Configuration
{
   /// <summary>
   /// Common values used for setting and reading grid values
   /// </summary>
   public abstract class DisplayFormat
   {
      /// <summary>
      /// The private constructor keeps DisplayFormat from being instantiated or subclassed outside
      /// itself; it serves only as a holder for the nested enums.
      /// </summary>
      private DisplayFormat()
      {
      }

      /// <summary>
      /// One value from a standard to use for azimuth/bearing display and input within the InRoads software
      /// </summary>
      public enum AspectEnum
      {
         /// <summary>
         /// Azimuths measured from 0 at due south through +/- 180 at due north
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
      /// One value from a standard to use for station display and input within the InRoads software
      /// </summary>
      public enum StationEnum
      {
         /// <summary>
         /// Station plus 3 digits dot 2 digits
         /// </summary>
         sPLUSsssDOTss = 2,
         /// <summary>
         /// Station 2 digits plus plus 2 digigits dot 2 digits
         /// </summary>
         ssPLUSssDOTss = 1,
         /// <summary>
         /// Station plus 4 digits dot 2 digits
         /// </summary>
         ssssDOTss = 0
      }

      /// <summary>
      /// One value from a common standard to use for angular display value and input within the InRoads software
      /// </summary>
      public enum DirectionEnum
      {
         /// <summary>
         /// Direction with decimal degree precision
         /// </summary>
         dddDOTdd = 1,
         /// <summary>
         /// Direction with minute/seconds precision
         /// </summary>
         dddCARETmmssss = 0
      }

      /// <summary>
      /// One value from a standard roadway slope depiction within the InRoads software
      /// </summary>
      public enum SlopeEnum
      {
         /// <summary>
         /// Horizontal Units Per One Vertical Units
         /// </summary>
         HorizontalUnitsPerOneVerticalUnits = 11,
         /// <summary>
         /// Vertical Units Per 1000 Horiz Units
         /// </summary>
         VerticalUnitsPer1000HorizUnits = 10,
         /// <summary>
         /// 1:n Ratio of Vertical Units Per One Horiz Units
         /// </summary>
         RatioOneVertUnitPerHorizUnits = 9,
         /// <summary>
         /// 1:n Ratio Vert (sixteenth Inches Per One Horiz Foot)
         /// </summary>
         RatioVertSixteenthInchesPerOneHorizFoot = 8,
         /// <summary>
         /// 1:n Ratio Vert (eigth Inches Per One Horiz Foot)
         /// </summary>
         RatioVertEightInchesPerOneHorizFoot = 7,
         /// <summary>
         /// 1:n Ratio Vert (quarter Inches Per One Horiz Foot)
         /// </summary>
         RatioVertQuarterInchesPerOneHorizFoot = 6,
         /// <summary>
         /// 1:n Ratio Vert (halt Inches Per One Horiz Foot)
         /// </summary>
         RatioVertHalfInchesPerOneHorizFoot = 5,
         /// <summary>
         /// 1:n Ratio Vert (inches Per One Horiz Foot)
         /// </summary>
         RatioVertInchesPerOneHorizFoot = 4,
         /// <summary>
         /// 1:n Ratio Vert (feet per One Horizontal Foot)
         /// </summary>
         RatioVertFeetPerOneHorizFoot = 3,
         /// <summary>
         /// 1:n Ratio Vert (units Per One Horiz Unit)
         /// </summary>
         RatioVerUnitsPerOneHorizUnit = 2,
         /// <summary>
         /// Percent Format (vert/Horiz * 100)
         /// </summary>
         PercentVertUnitsPerHorizUnits = 1,
         /// <summary>
         /// Vert/Horiz (to at least 6 decimal places)
         /// </summary>
         DecimalVertUnitsPerHorizUnits = 0
      }
   }
}
