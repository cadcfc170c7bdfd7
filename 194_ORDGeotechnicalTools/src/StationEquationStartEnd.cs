/*
 * Plain record pairing one region's start and end equation stations with matching start and end
 * distances along.
 */
namespace ORDGeotechnicalTools
{
	public class StationEquationStartEnd
	{
		public double startEquationStation;
		public double endEquationStation;
		public int regionNumber;
		public double startDistanceAlong;
		public double endDistanceALong;
	}
}
