namespace Bentley.InRoads.Sdk.Configuration
{
   /// <summary>
   /// Common values used to set rounding values for labels, corridors, plans production, COGO operations and others.
   /// Values can be set individually for central alignments (horizontals), offset alignments (parallels) and cross sections (labels).
   /// </summary>
   /// <remarks>
   /// The most common use would be to set the file horizontal and vertical precision values to dddDD (three digits to the left of the decimal point
   /// and 2 precision digits to the right). Additional items which can also be set include the 3 common formats used to display stations.
   /// </remarks>
   public abstract class Precision
   {
      /// <summary>
      /// The class is abstract, so this public constructor can only be reached from a derived
      /// class.
      /// </summary>
      public Precision()
      {
      }
   }
}
