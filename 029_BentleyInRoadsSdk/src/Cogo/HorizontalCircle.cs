/*
 * Declares part of a horizontal circle alignment element, holding one private integer field.
 */
using Bentley.InRoads.Sdk;
using Bentley.InRoads.Sdk.Common;

namespace Bentley.InRoads.Sdk.Cogo
{
   /// <summary>
   /// HorizontalCircle class.
   /// </summary>
   public partial class HorizontalCircle : HorizontalElement
   {
      private int ChordDefinition;
   }
}
