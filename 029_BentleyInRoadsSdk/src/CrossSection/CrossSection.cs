/*
 * Identifies one cross section by set and section index, from which its surface collection is
 * built.
 */
namespace Bentley.InRoads.Sdk.CrossSection
{
    public partial class CrossSection
    {
        private int SetIndex;
        private int SectionIndex;

        /// <summary>
        /// Each read constructs a new collection from the stored indices.
        /// </summary>
        public CrossSectionSurfaceCollection Surfaces
        {
            get
            {
                return new CrossSectionSurfaceCollection(
                    this.SetIndex,
                    this.SectionIndex);
            }
        }
        internal CrossSection(int setIndex, int sectionIndex)
        {
            this.SetIndex = setIndex;
            this.SectionIndex = sectionIndex;
        }
    }
}
