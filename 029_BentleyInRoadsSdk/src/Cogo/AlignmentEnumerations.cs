namespace Bentley.InRoads.Sdk.Cogo
{
   /// <summary>
   /// Alignment element types.
   /// </summary>
   public enum AlignmentType
   {
      /// <summary>
      /// Alignment made through Cogo operations.
      /// </summary>
      Cogo = 0x0002,
      /// <summary>
      /// Horizontal alignment.
      /// </summary>
      Horizontal = 0x0004,
      /// <summary>
      /// Vertical profile.
      /// </summary>
      Vertical = 0x0008,
      /// <summary>
      /// Horizontal equation(s).
      /// </summary>
      Equation = 0x0010,
      /// <summary>
      /// Horizontal events.
      /// </summary>
      HorizontalEvent = 0x0020,
      /// <summary>
      /// Vertical events.
      /// </summary>
      VerticalEvent = 0x0040,
      /// <summary>
      /// Cant transitions.
      /// </summary>
      Cant = 0x0080,
      /// <summary>
      /// Turnout alignment.
      /// </summary>
      Turnout = 0x0400
   }

   /// <summary>
   /// Curvature types.
   /// </summary>
   public enum CurvatureType
   {
      /// <summary>
      /// Left curvature.
      /// </summary>
      Left = -1,
      /// <summary>
      /// Right curvature.
      /// </summary>
      Right = 1,
   }

   /// <summary>
   /// Specifies the rate-is types.
   /// </summary>
   public enum RateIsType
   {
      /// <summary>
      /// Ignores cross slopes.
      /// </summary>
      Ignore = 0,
      /// <summary>
      /// Normal crown cross slopes.
      /// </summary>
      NormalCrown = 1,
      /// <summary>
      /// Reverse crown cross slopes.
      /// </summary>
      ReverseCrown = 2,
   }

   /// <summary>
   /// Horizontal geometric transition types.
   /// </summary>
   public enum TransitionType
   {
      /// <summary> 	
      /// Linear transitions.
      /// </summary> 	
      Linear = 0x0000,
      /// <summary>
      /// Constant transitions.
      /// </summary>
      Constant = 1,
      /// <summary>
      /// Clothoid transitions.
      /// </summary>
      Clothoid = 0x0400,
      /// <summary>
      /// Bloss transitions.
      /// </summary>
      Bloss = 0x0800,
      /// <summary>
      /// Sinusoid transitions.
      /// </summary>
      Sinusoid = 0x1000,
      /// <summary>
      /// Cubic transitions.
      /// </summary>
      Cubic = 0x2000,
      /// <summary>
      /// Biquadratic transitions.
      /// </summary>
      Biquadratic = 0x4000,
      /// <summary>
      /// Cosine transitions.
      /// </summary>
      Cosine = 0x10000,
      /// <summary>
      /// Viennese transitions.
      /// </summary>
      Viennese = 0x40000
   }
}
