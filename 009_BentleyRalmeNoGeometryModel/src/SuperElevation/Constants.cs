namespace Bentley.RalmeNo.GeometryModel.SuperElevation
{
    static class Constants
    {
        /// <summary>
        /// NC and RC are sentinel crossfall values of -999 and 999, outside any real crossfall.
        /// Test for them before doing arithmetic with a crossfall.
        /// </summary>
        public const double NC = -999; // no crossfall
        public const double RC = 999; // reverse crown
    }
}
