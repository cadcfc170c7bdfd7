/*
 * Declares part of a horizontal spiral alignment element and a nested list of its transition
 * kinds.
 */
using Bentley.InRoads.Sdk;
using Bentley.InRoads.Sdk.Common;

namespace Bentley.InRoads.Sdk.Cogo
{
   /// <summary>
   /// HorizontalSpiral class.
   /// </summary>
   public partial class HorizontalSpiral : HorizontalElement
   {
      /// <summary>
      /// Horizontal Geometric Transition Types.
      /// </summary>
      public enum TypeEnum
      {
         /// <summary>
         /// Each value is a distinct power of two, and 128 is not used. These numbers differ from
         /// TransitionType (Clothoid is 1 here, 0x0400 there), so casting one enumeration to the
         /// other does not keep the name.
         /// </summary>
         Clothoid = 1,
         Bloss = 2,
         HalfBloss = 4,
         Sinusoid = 8,
         HalfSinusoid = 16,
         Cubic = 32,
         Biquadratic = 64,
         HalfBiquadratic = 256,
         Cosine = 512,
         HalfCosine = 1024,
         Viennese = 2048,
         HalfViennese = 4096
      }
   }

}
