using System;
using Bentley.InRoads.Sdk.Common;
using Bentley.InRoads.Sdk.Cogo;
using System.Runtime.CompilerServices;

namespace Bentley.InRoads.Sdk.Common
{
   /// <summary>
   /// Double formatting constants.
   /// </summary>
   public enum DoubleType
   {
      /// <summary>
      /// XY	xy
      /// </summary>
      xy = 0x00000001,
      /// <summary>
      /// Z Z
      /// </summary>
      z = 0x00000002,
      /// <summary>
      /// Angle	azimuths,bearings,angular measurements,rotation values
      /// </summary>
      angle = 0x00000004,
      /// <summary>
      /// Slope	element and travel slopes
      /// </summary>
      slope = 0x00000008,
      /// <summary>
      /// Direction direction display
      /// </summary>
      direction = 0x00000010,
      /// <summary>
      /// Linear Linear dimension values
      /// </summary>
      linear = 0x00000020,
      /// <summary>
      /// Area Area values
      /// </summary>
      area = 0x00000100,
      /// <summary>
      /// Cant Cant values
      /// </summary>
      cant = 0x00000040,
      /// <summary>
      /// Scaled Linear	Scaled linear dimensions
      /// </summary>
      scaledLinear = 0x00000400,
      /// <summary>
      /// Parabolic Parabolic values
      /// </summary>
      parabolic = 0x00000800,
      /// <summary>
      /// Degree Of Curve	Degree of curve values
      /// </summary>
      degreeOfCurve = 0x00001000,
      /// <summary>
      /// Station Stationing values
      /// </summary>
      station = 0x00000080,
      /// <summary>
      /// Acre Hectare Area values in alternate units
      /// </summary>
      acreRHectarcs = 0x00000200
   }

   /// <summary>
   /// Specifies either curves are arc definition or chord definition.
   /// </summary>
   public enum HorizontalCurveType
   {
      /// <summary>
      /// Arc definition format.
      /// </summary>
      Arc = 1,
      /// <summary>
      /// Chord definition format.
      /// </summary>
      Chord = 0
   }

   /// <summary>
   /// Vertical curve types.
   /// </summary>
   public enum VerticalCurveType
   {
      /// <summary>
      /// Circular curves.
      /// </summary>
      Circular = 1,
      /// <summary>
      /// Parabolic curves.
      /// </summary>
      Parabolic = 0
   }
}

namespace Bentley.InRoads.Sdk.Configuration
{
   /// <summary>
   /// Specifies the various types of measuring units.
   /// </summary>
   public abstract class Units
   {
      /// <summary>
      /// Angular measurement formats.
      /// </summary>
      public enum AngularType
      {
         /// <summary>
         /// Degrees is 0, so a default or zero-initialized value means degrees.
         /// </summary>
         Radians = 2,
         Grads = 1,
         Degrees = 0
      }

   }

   /// <summary>
   /// Linear measurement formats.
   /// </summary>
   public enum LinearType
   {
      /// <summary>
      /// Imperial is 0, so an uninitialized value means imperial units.
      /// </summary>
      Imperial = 0,
      Metric = 1
   }

}
