/*
 * Holds settings for meshes. These are cut and fill factors, material and mass-ordinate flags, a
 * volume option, a custom display option, a surface geometry aspect kept under a tag, and two
 * geometry aspects kept in their own IObjectHolder instances. Field initializers supply the
 * defaults: both factors 1.0, all flags false, VolumeOption None and CustomDisplay Both. Copying
 * from a mesh source takes the two factors, SplitMaterial and the two holder-backed aspects.
 */
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement
{
    public class MeshObjectSettings : ApplicationObjectSettings
    {
        public static MeshObjectSettings Create()
        {
            return new MeshObjectSettings();
        }

        /// <summary>
        /// This class has no Initialize override, so these initializer values of 1.0 are the
        /// starting factors.
        /// </summary>
        private double m_dCutFactor = 1.0;
        public double CutFactor
        {
            get { return m_dCutFactor; }
            set { m_dCutFactor = value; }
        }

        private double m_dFillFactor = 1.0;
        public double FillFactor
        {
            get { return m_dFillFactor; }
            set { m_dFillFactor = value; }
        }

        private bool m_bSplitMaterial;
        public bool SplitMaterial
        {
            get { return m_bSplitMaterial; }
            set { m_bSplitMaterial = value; }
        }

        /// <summary>
        /// Neither mass-ordinate flag is copied in OnCopyFrom; they start false and change only
        /// through their setters.
        /// </summary>
        private bool m_bIncludeFillInMassOrdinate;
        public bool IncludeFillInMassOrdinate
        {
            get { return m_bIncludeFillInMassOrdinate; }
            set { m_bIncludeFillInMassOrdinate = value; }
        }

        private bool m_bIncludeCutInMassOrdinate;
        public bool IncludeCutInMassOrdinate
        {
            get { return m_bIncludeCutInMassOrdinate; }
            set { m_bIncludeCutInMassOrdinate = value; }
        }

        /// <summary>
        /// The option entries start as None and Both and are not copied in OnCopyFrom.
        /// </summary>
        private OptionEntry<MeshVolumeOption> m_volumeOption = new OptionEntry<MeshVolumeOption>(MeshVolumeOption.None);
        public OptionEntry<MeshVolumeOption> VolumeOption
        {
            get { return m_volumeOption; }
            set { m_volumeOption = value; }
        }

        private OptionEntry<CustomDisplayOption> m_customDisplayOption = new OptionEntry<CustomDisplayOption>(CustomDisplayOption.Both);
        public OptionEntry<CustomDisplayOption> CustomDisplay
        {
            get { return m_customDisplayOption; }
            set { m_customDisplayOption = value; }
        }

        /// <summary>
        /// The surface aspect lives in the base class's tag-keyed storage, unlike the two aspects
        /// below, which use dedicated holders.
        /// </summary>
        private const string m_tagSurfaceGeometryAspect = "TagSurface";
        public GeometryAspect SurfaceGeometryAspect
        {
            get
            {
                return this.GetGeometryAspectByTag(m_tagSurfaceGeometryAspect);
            }
            set
            {
                this.SetGeometryAspectByTag(m_tagSurfaceGeometryAspect, value);
            }
        }

        /// <summary>
        /// Each holder is created per instance. The internal setters replace the holder itself, and
        /// the aspect properties dereference it with no null check.
        /// </summary>
        private IObjectHolder m_ReplacedGeometryAspectHolder = new ObjectHolder();

        internal IObjectHolder ReplacedGeometryAspectHolder
        {
            get
            {
                return m_ReplacedGeometryAspectHolder;
            }
            set
            {
                m_ReplacedGeometryAspectHolder = value;
            }
        }

        private IObjectHolder m_RemovedAndReplacedGeometryAspectHolder = new ObjectHolder();

        internal IObjectHolder RemovedAndReplacedGeometryAspectHolder
        {
            get
            {
                return m_RemovedAndReplacedGeometryAspectHolder;
            }
            set
            {
                m_RemovedAndReplacedGeometryAspectHolder = value;
            }
        }

        /// <summary>
        /// The getter casts with as, so a referenced object that is not a GeometryAspect reads as
        /// null.
        /// </summary>
        public GeometryAspect RemovedAndReplacedGeometryAspect
        {
            get
            {
                return this.RemovedAndReplacedGeometryAspectHolder.ObjectReference as GeometryAspect;
            }
            set
            {
                this.RemovedAndReplacedGeometryAspectHolder.ObjectReference = value;
            }
        }

        public GeometryAspect ReplacedGeometryAspect
        {
            get
            {
                return this.ReplacedGeometryAspectHolder.ObjectReference as GeometryAspect;
            }
            set
            {
                this.ReplacedGeometryAspectHolder.ObjectReference = value;
            }
        }

        protected override void OnCopyFrom(IObjectTracker targetObjectSpace, ContentManagementModel.ContentManagementModel targetModel, IObjectTracker libraryObjectSpace, ApplicationObjectSettings sourceObjectSetting)
        {
            // Does not call the base copy; a source of another type, or null, returns with nothing
            // changed.
            MeshObjectSettings sourceMeshObjectSettings = sourceObjectSetting as MeshObjectSettings;

            if ( sourceMeshObjectSettings == null )
            {
                return;
            }

            CutFactor = sourceMeshObjectSettings.CutFactor;
            FillFactor = sourceMeshObjectSettings.FillFactor;
            SplitMaterial = sourceMeshObjectSettings.SplitMaterial;

            // An aspect is replaced only when the source has one, and the stored value is what
            // AddGeometryAspectFromLibrary returns for the target model. A null source aspect
            // leaves the current one.
            if (sourceMeshObjectSettings.ReplacedGeometryAspect != null)
            {
                ReplacedGeometryAspect = ContentManagementModel.ContentManagementModel.AddGeometryAspectFromLibrary(targetObjectSpace, targetModel, sourceMeshObjectSettings.ReplacedGeometryAspect);
            }

            if (sourceMeshObjectSettings.RemovedAndReplacedGeometryAspect != null)
            {
                RemovedAndReplacedGeometryAspect = ContentManagementModel.ContentManagementModel.AddGeometryAspectFromLibrary(targetObjectSpace, targetModel, sourceMeshObjectSettings.RemovedAndReplacedGeometryAspect);
            }
        }
    }
}
