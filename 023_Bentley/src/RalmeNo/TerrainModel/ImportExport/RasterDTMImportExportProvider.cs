/*
 * Imports raster terrain files through one shared provider that several format subclasses reuse,
 * each differing only in its localized name and its extension filter. Every instance registers
 * itself with DTMImportExportManager when constructed and keeps one SurfaceFileFilter per
 * upper-cased file name. GetFilterProperties creates that entry and wraps it in a lightweight EC
 * instance, whose delegates read the image size and read or write the maximum point count.
 * GetFileUnit, GetValidFileUnits and ImportDTM look up the same entry, so until
 * GetFilterProperties has run for a file they return None, the full base unit list, or null.
 * Export is not supported, and GetFileGCS opens the file directly instead of using the cached
 * entry.
 */
using System;
using System.Collections.Generic;
using Bentley.TerrainModelNET;
using System.IO;
using Bentley.TerrainModelNET.Formats;
using Bentley.GeometryNET;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.GeoCoordinatesNET;
using Bentley.ECObjects.UI;

namespace Bentley.RalmeNo.TerrainModel.ImportExport
{
    /// <summary>
    /// Known import/export format handler  
    /// </summary>
    internal class RasterDTMImportExportProvider : DTMImportExportProvider
    {
        #region "Private Fields"
        /// <summary>
        ///  Dictionary of files available
        /// </summary>
        protected Dictionary<string, SurfaceFileFilter> m_surfaceFilters = new Dictionary<string, SurfaceFileFilter>();
        #endregion

        #region "Constructor"
        /// <summary>
        /// Constructs the object
        /// </summary>
        public RasterDTMImportExportProvider(string name, string description, string filter)
            : base(name, description, filter)
        {
            // Registration happens inside the constructor, so building any subclass instance is
            // enough to add it to the manager; no separate registration call is needed.
            DTMImportExportManager.Instance.RegisterProvider(this);
        }
        #endregion

        #region Public Methods
        /// <summary>
        /// Get the GCS of the physical file
        /// </summary>
        public override BaseGCS GetFileGCS(string fileName)
        {
            BaseGCS baseGCS;

            // A missing path returns null before any converter is created, so
            // ImagePPConverter.Create is only attempted on files that exist.
            if (File.Exists(fileName))
            {
                // The using block disposes the converter as soon as the GCS has been read; no
                // converter is kept on the provider.
                using (ImagePPConverter imagePPConverter = ImagePPConverter.Create(fileName))
                {
                    baseGCS = imagePPConverter.GCS;
                }
            }
            else
            {
                return null;
            }

            return baseGCS;
        }

        /// <summary>
        ///  Gets whether this format supports Import.
        /// </summary>
        public override bool CanImport
        {
            get { return true; }
        }

        /// <summary>
        /// Gets whether this format supports Export.
        /// </summary>
        public override bool CanExport
        {
            get { return false; }
        }

        /// <summary>
        /// Checks if a file is supported.
        /// </summary>
        /// <param name="filename">Name of the file.</param>
        /// <returns></returns>
        public override bool IsFileSupported(string filename)
        {
            // The result comes entirely from the base extension check, which compares
            // Path.GetExtension of the file with that of each ';'-separated filter. For example,
            // the filter "*catd.ddf" yields ".ddf", so "site.DDF" also passes because the
            // comparison ignores case.
            if (!base.IsFileSupported(filename))
                return false;

            return true;
        }

        /// <summary>
        /// Get file unit for a surface  definition
        /// </summary>
        /// <param name="fileName">surface name</param>
        /// <returns>file unit</returns>
        public override FileUnit GetFileUnit(string fileName)
        {
            SurfaceFileFilter surfaceFileFilter;
            // Keys are upper-cased here and in GetFilterProperties, so "a.tif" and "A.TIF" share
            // one entry; TryGetValue leaves the variable null when GetFilterProperties has not yet
            // created an entry.
            this.m_surfaceFilters.TryGetValue(fileName.ToUpper(), out surfaceFileFilter);
            if (surfaceFileFilter != null)
            {
                string value = surfaceFileFilter.ImageUnits;
                // Spaces are stripped and the text is lower-cased before matching, so "US Survey
                // Foot" becomes "ussurveyfoot" and maps to SurveyFeet; any unmatched text falls
                // through to FileUnit.None.
                switch (value.Replace(" ", "").ToLower())
                {
                    case "centimeter": return FileUnit.Centimeters;
                    case "foot": return FileUnit.Feet;
                    case "inch": return FileUnit.Inches;
                    case "kilometer": return FileUnit.Kilometers;
                    case "meter": return FileUnit.Meters;
                    case "mile": return FileUnit.Miles;
                    case "millimeter": return FileUnit.Millimeters;
                    case "ussurveyfoot": return FileUnit.SurveyFeet;
                }
            }
            return FileUnit.None;
        }

        /// <summary>
        /// Gets the valid file unit text.
        /// </summary>
        /// <param name="fileName"></param>
        /// <returns></returns>
        public override ValidUnitsForImport GetValidFileUnits(string fileName)
        {
            // A recognized unit declared by the raster restricts the choice to that single unit.
            // Otherwise, including when no filter entry exists yet, the base list of nine units is
            // offered.
            FileUnit implicitFileUnit = this.GetFileUnit(fileName);

            if (implicitFileUnit != FileUnit.None)
            {
                FileUnit[] fileUnits = new FileUnit[] { implicitFileUnit };
                string[] fileUnitText = new string[] { this.GetUnitDescription(implicitFileUnit) };

                return new ValidUnitsForImport(fileUnits, fileUnitText);
            }

            return base.GetValidFileUnits(fileName);
        }

        /// <summary>
        /// Reads raster images. 
        /// </summary>
        /// <param name="description"></param>
        /// <returns></returns>
        public override DTM ImportDTM(DTMImportExportDescription description)
        {
            SurfaceFileFilter surfaceFileFilter;
            // Importing depends on the entry created by GetFilterProperties, so it sees any
            // MaxNumberOfPoints value edited through the property pane. A file that never went
            // through GetFilterProperties yields null.
            this.m_surfaceFilters.TryGetValue(description.Filename.ToUpper(), out surfaceFileFilter);
            if (surfaceFileFilter != null)
                return surfaceFileFilter.DoImport();

            return null;
        }

        /// <summary>
        /// Returns the properties.
        /// </summary>
        /// <param name="fileName"></param>
        /// <returns></returns>
        public override IECInstance GetFilterProperties(string fileName)
        {
            SurfaceFileFilter surfaceFileFilter;
            // The first call for a file creates the filter and caches it under the upper-cased
            // name, and later calls reuse it. Values set through the returned instance therefore
            // persist until ImportDTM reads the same object.
            if (m_surfaceFilters.ContainsKey(fileName.ToUpper()))
                surfaceFileFilter = this.m_surfaceFilters[fileName.ToUpper()];
            else
            {
                // The filter is built from the upper-cased name, not the name exactly as passed
                // in.
                surfaceFileFilter = new SurfaceFileFilter(fileName.ToUpper());
                this.m_surfaceFilters.Add(fileName.ToUpper(), surfaceFileFilter);
            }

            // GetClass builds a new class on every call; the cached filter becomes the instance
            // data that the get and set delegates cast back.
            return SurfaceFileFilterPropertyProvider.GetClass().CreateInstance(surfaceFileFilter);
        }

        /// <summary>
        /// Exports the DTMs.
        /// </summary>
        /// <param name="exportedDtm"></param>
        /// <param name="fileName"></param>
        /// <param name="surfaceName"></param>
        /// <param name="isMetric"></param>
        /// <param name="fileUnits"></param>
        /// <param name="sourceUnit"></param>
        public override void ExportDTM(DTM exportedDtm, string fileName, string surfaceName, bool isMetric, FileUnit fileUnits, FileUnit sourceUnit)
        {
            // Every call throws. CanExport returns false, so callers that check it first do not
            // reach this method.
            throw new Exception("The method or operation is not implemented.");
        }
        #endregion
    }

    #region "Format Handlers"
    /// <summary>
    /// Known import/export format handler  
    /// </summary>
    [DTMImportExportProviderAttribute(
        Name = "DDF File",
        Description = "DDF File",
        FileFilter = "*catd.ddf",
        CanImport = true
     )]
    internal class DDFDTMImportExportProvider : RasterDTMImportExportProvider
    {
        #region "Constructor"
        /// <summary>
        /// Constructs the provider
        /// </summary>
        public DDFDTMImportExportProvider()
            : base(StringLocalizer.Instance.GetLocalizedString("SSS_DDF_File"), StringLocalizer.Instance.GetLocalizedString("SSS_DDF_File"), "*catd.ddf")
        { }
        #endregion
    }
    /// <summary>
    /// Known import/export format handler  
    /// </summary>
    [DTMImportExportProviderAttribute(
        Name = "TIF File",
        Description = "TIF File",
        FileFilter = "*.tif",
        CanImport = true
    )]
    internal class TIFDTMImportExportProvider : RasterDTMImportExportProvider
    {
        #region "Constructor"
        /// <summary>
        /// Constructs the provider
        /// </summary>
        public TIFDTMImportExportProvider()
            : base(StringLocalizer.Instance.GetLocalizedString("SSS_TIF_File"), StringLocalizer.Instance.GetLocalizedString("SSS_TIF_File"), "*.tif")
        { }
        #endregion
    }

    /// <summary>
    /// Known import/export format handler  
    /// </summary>
    [DTMImportExportProviderAttribute(
        Name = "DTED0 File",
        Description = "Raster Surface",
        FileFilter = "*.dt0",
        CanImport = true
    )]
    internal class DT0DTMImportExportProvider : RasterDTMImportExportProvider
    {
        #region "Constructor"
        /// <summary>
        /// Constructs the provider
        /// </summary>
        public DT0DTMImportExportProvider()
            : base(StringLocalizer.Instance.GetLocalizedString("SSS_DTED0_File"), StringLocalizer.Instance.GetLocalizedString("SSS_DTED0_File"), "*.dt0")
        { }
        #endregion
    }

    /// <summary>
    /// Known import/export format handler  
    /// </summary>
    [DTMImportExportProviderAttribute(
        Name = "DTED1 File",
        Description = "DTED1 File",
        FileFilter = "*.dt1",
        CanImport = true
    )]
    internal class DT1DTMImportExportProvider : RasterDTMImportExportProvider
    {
        #region "Constructor"
        /// <summary>
        /// Constructs the provider
        /// </summary>
        public DT1DTMImportExportProvider()
            : base(StringLocalizer.Instance.GetLocalizedString("SSS_DTED1_File"), StringLocalizer.Instance.GetLocalizedString("SSS_DTED1_File"), "*.dt1")
        { }
        #endregion
    }

    /// <summary>
    /// Known import/export format handler  
    /// </summary>
    [DTMImportExportProviderAttribute(
        Name = "DTED2 File",
        Description = "DTED2 File",
        FileFilter = "*.dt2",
        CanImport = true
    )]
    internal class DT2DTMImportExportProvider : RasterDTMImportExportProvider
    {
        #region "Constructor"
        /// <summary>
        /// Constructs the provider
        /// </summary>
        public DT2DTMImportExportProvider()
            : base(StringLocalizer.Instance.GetLocalizedString("SSS_DTED2_File"), StringLocalizer.Instance.GetLocalizedString("SSS_DTED2_File"), "*.dt2")
        { }
        #endregion
    }

    /// <summary>
    /// Known import/export format handler  
    /// </summary>
    [DTMImportExportProviderAttribute(
        Name = "USG DEM File",
        Description = "USG DEM File",
        FileFilter = "*.dem",
        CanImport = true
    )]
    internal class USGDEMDTMImportExportProvider : RasterDTMImportExportProvider
    {
        #region "Constructor"
        /// <summary>
        /// Constructs the provider
        /// </summary>
        public USGDEMDTMImportExportProvider()
            : base(StringLocalizer.Instance.GetLocalizedString("SSS_USG_DEM_File"), StringLocalizer.Instance.GetLocalizedString("SSS_USG_DEM_File"), "*.dem")
        { }
        #endregion
    }

    /// <summary>
    /// Known import/export format handler  
    /// </summary>
    [DTMImportExportProviderAttribute(
        Name = "Spot Dimap File",
        Description = "Spot Dimap File",
        FileFilter = "*.dim",
        CanImport = true
    )]
    internal class SpotDTMImportExportProvider : RasterDTMImportExportProvider
    {
        #region "Constructor"
        /// <summary>
        /// Constructs the provider
        /// </summary>
        public SpotDTMImportExportProvider()
            : base(StringLocalizer.Instance.GetLocalizedString("SSS_Spot_Dimap_File"), StringLocalizer.Instance.GetLocalizedString("SSS_Spot_Dimap_File"), "*.dim")
        { }
        #endregion
    }

    /// <summary>
    /// Known import/export format handler  
    /// </summary>
    [DTMImportExportProviderAttribute(
        Name = "Erdas IMG File",
        Description = "Erdas IMG File",
        FileFilter = "*.img",
        CanImport = true
    )]
    internal class ImgDTMImportExportProvider : RasterDTMImportExportProvider
    {
        #region "Constructor"
        /// <summary>
        /// Constructs the provider
        /// </summary>
        public ImgDTMImportExportProvider()
            : base(StringLocalizer.Instance.GetLocalizedString("SSS_Erdas_IMG_File"), StringLocalizer.Instance.GetLocalizedString("SSS_Erdas_IMG_File"), "*.img")
        { }
        #endregion
    }

    /// <summary>
    /// Known import/export format handler  
    /// </summary>
    [DTMImportExportProviderAttribute(
        Name = "HGT File",
        Description = "HGT File",
        FileFilter = "*.hgt",
        CanImport = true
    )]
    internal class HgtDTMImportExportProvider : RasterDTMImportExportProvider
    {
        #region "Constructor"
        /// <summary>
        /// Constructs the provider
        /// </summary>
        public HgtDTMImportExportProvider()
            : base(StringLocalizer.Instance.GetLocalizedString("SSS_HGT_IMG_File"), StringLocalizer.Instance.GetLocalizedString("SSS_HGT_IMG_File"), "*.hgt")
        { }
        #endregion
    }

    #endregion

    /// <summary>
    /// Surface File Filter Property Provider
    /// </summary>
    public class SurfaceFileFilterPropertyProvider
    {
        /// <summary>
        /// The EC class name given to the lightweight class that GetClass builds.
        /// </summary>
        private const string CLASS_File = "SurfaceFileFilter";

        /// <summary>
        /// Both property names are built on this prefix, giving "SurfaceFileFilter_ImageSize" and
        /// "SurfaceFileFilter_MaxPoints".
        /// </summary>
        private const string PROP_PREFIX = "SurfaceFileFilter_";

        private const string PROP_Filter_ImageSize = PROP_PREFIX + "ImageSize";
        private const string PROP_Filter_MaxPoints = PROP_PREFIX + "MaxPoints";

        private static Bentley.ECObjects.Lightweight.LightweightClass m_class;

        /// <summary>
        /// These values are stored as each property's property data and cast back through
        /// (PropertyIndex)(int) in both delegates, so each property must keep a distinct value.
        /// </summary>
        private enum PropertyIndex
        {
            ImageSize = 90,
            MaxPoints = 100,
        };

        private const string LOCALIZABLE_STRINGS_RESOURCES_ROOT = "Bentley.Civil.DTM.ImagePP.LocalizableStrings";

        /// <summary>
        /// Gets the class.
        /// </summary>
        /// <returns></returns>
        public static Bentley.ECObjects.Lightweight.LightweightClass GetClass()
        {
            // The static field is replaced on every call, so it always holds the class from the
            // most recent call; callers use the returned value.
            m_class = new Bentley.ECObjects.Lightweight.LightweightClass(CLASS_File);

            // Raster Filter
            Bentley.ECObjects.Lightweight.LightweightInt32Type indexIntegerType = new Bentley.ECObjects.Lightweight.LightweightInt32Type(GetIntegerDelegate, SetIntegerDelegate);
            // The category's label and description are resolved through StringLocalizer, while
            // "RasterFilterProperties" is its fixed internal name.
            string localizedCategoryName = StringLocalizer.Instance.GetLocalizedString("SimpleRasterFilter");
            string localizedCategoryDesc = StringLocalizer.Instance.GetLocalizedString("RasterFileFilterProperties");
            // The category is created with priority 299990, and its two properties take 299980 and
            // 299970 below it, placing MaxPoints ahead of ImageSize in that ordering.
            IECInstance localCategory = Bentley.ECObjects.UI.ECPropertyPane.CreateCategory("RasterFilterProperties", localizedCategoryName, localizedCategoryDesc, 299990, true);

            // MaxPoints is the one editable property, and its writes reach the filter through
            // SetIntegerDelegate.
            Bentley.ECObjects.Lightweight.LightweightProperty lightweightProperty = new Bentley.ECObjects.Lightweight.LightweightProperty(PROP_Filter_MaxPoints, indexIntegerType, PropertyIndex.MaxPoints);
            ECPropertyPane.SetPriority(lightweightProperty, 299980);
            lightweightProperty.DisplayLabel = StringLocalizer.Instance.GetLocalizedString("MaxPoints");
            lightweightProperty.IsReadOnly = false;
            ECPropertyPane.SetCategory(lightweightProperty, localCategory);
            m_class.Add(lightweightProperty);

            // ImageSize reuses the same integer type and delegates but is read-only, which is why
            // SetIntegerDelegate has no ImageSize case.
            lightweightProperty = new Bentley.ECObjects.Lightweight.LightweightProperty(PROP_Filter_ImageSize, indexIntegerType, PropertyIndex.ImageSize);
            ECPropertyPane.SetPriority(lightweightProperty, 299970);
            lightweightProperty.DisplayLabel = StringLocalizer.Instance.GetLocalizedString("ImageSize");
            lightweightProperty.IsReadOnly = true;
            ECPropertyPane.SetCategory(lightweightProperty, localCategory);
            m_class.Add(lightweightProperty);

            return m_class;
        }

        /// <summary>
        ///  GetIntegerDelegate
        /// </summary>
        private static int GetIntegerDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            // Stays 0 when instanceData is not a SurfaceFileFilter or the property data matches no
            // known index, so the pane shows 0 rather than failing.
            int result = 0;

            SurfaceFileFilter surfaceFileFilter = instanceData as SurfaceFileFilter;
            if (null != surfaceFileFilter)
            {
                switch ((PropertyIndex)(int)propertyData)
                {
                    case PropertyIndex.ImageSize:
                        {
                            // The filter's image size is narrowed to int for the Int32 property
                            // type.
                            result = (int)surfaceFileFilter.ImageSize;
                            break;
                        }
                    case PropertyIndex.MaxPoints:
                        {
                            // The filter's point count is narrowed to int for display in the Int32
                            // property.
                            result = (int)surfaceFileFilter.MaxNumberOfPoints;
                            break;
                        }
                }
            }

            return result;
        }

        /// <summary>
        /// SetIntegerDelegate
        /// </summary>
        private static void SetIntegerDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, int value)
        {
            // Unlike the getter, this setter casts instanceData directly, so a
            // non-SurfaceFileFilter instance throws InvalidCastException. Writes for any index
            // other than MaxPoints are silently ignored.
            switch ((PropertyIndex)(int)propertyData)
            {
                // The int from the pane is cast to ulong; in an unchecked context a negative entry
                // such as -1 becomes 18446744073709551615.
                case PropertyIndex.MaxPoints:
                    {
                        ((SurfaceFileFilter)instanceData).MaxNumberOfPoints = (ulong)value;
                        break;
                    }
            }
        }
    }
}
