namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Used for building profiles, or alignments from PVIs.
    /// This is just meant to be a simple struct.  Requires the user to fill out
    /// all the values correctly. Needs no support from CifGeometry to create the linear element.
    /// </summary>
    public class PVI
    {
        /// <summary>
        /// Every property starts at its default (0 for the numbers) and the caller must fill them
        /// in consistently.
        /// </summary>
        public PVI()
        {
        }

        public ProfileElementType ElementType
        {
            get;
            set;
        }

        public double Elevation
        {
            get;
            set;
        }

        /// <summary>
        /// The left and right curve lengths are separate, so a curve at this point can be
        /// unsymmetrical.
        /// </summary>
        public double CurveLengthLeft
        {
            get;
            set;

        }

        public double CurveLengthRight
        {
            get;
            set;
        }

        public double Radius
        {
            get;
            set;
        }

        /// <summary>
        /// Station and Elevation together locate this intersection point along the profile.
        /// </summary>
        public double Station
        {
            get;
            set;
        }

        public double Tangent
        {
            get;
            set;
        }
    }
}
