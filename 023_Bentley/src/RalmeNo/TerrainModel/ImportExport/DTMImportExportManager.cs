/*
 * Keeps one lazily built registry of terrain-model import/export providers, keyed by provider
 * name, and answers queries over it. The first call to GetProviders fills the dictionary. It makes
 * sure a plug-in manager instance is available, has it instantiate plug-ins marked with the
 * provider attribute, and then registers a fixed list of built-in providers. The other methods
 * loop over the registry. They ask each provider whether it handles a file and gather the surface
 * descriptions it returns, or they join the providers' filters into one file-dialog filter string.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Bentley.RalmeNo;

namespace Bentley.RalmeNo.TerrainModel.ImportExport
  {
  /// <summary>
  /// Class DTMImportExportManager.
  /// </summary>
  public class DTMImportExportManager
    {
    /// <summary>
    /// Stays null until the first GetProviders call. It is keyed by provider.Name, so a later
    /// provider with a name already present is ignored rather than replacing the first.
    /// </summary>
    private Dictionary<string, DTMImportExportProvider> m_providers;
    /// <summary>
    /// Created on the first read of Instance and reused afterwards.
    /// </summary>
    private static DTMImportExportManager s_instance;

    /// <summary>
    /// Initializes a new instance of the <see cref="DTMImportExportManager" /> class.
    /// </summary>
    internal DTMImportExportManager()
      {
      }

    private void LoadProviders()
      {
      // This must be assigned before any RegisterProvider call below, because RegisterProvider
      // goes through GetProviders. If it were assigned later, each registration would see null and
      // start LoadProviders again.
      m_providers = new Dictionary<string, DTMImportExportProvider>();
      PlugInManager plugInManager = null;
      // If reading the plug-in manager instance throws InvalidOperationException, plug-in classes
      // are located in the assemblies found by the loader, and the instance is then read again.
      try
        {
        plugInManager = PlugInManager.Instance;
        }
      catch (InvalidOperationException)
        {
        PlugInManager.Instance.LocatePlugInClasses(DTMImportExportProviderLoader.LocatePlugInsInAssemblies());
        plugInManager = PlugInManager.Instance;
        }
      // If a plug-in registers a provider during this call under the same name as a built-in one,
      // the plug-in's entry is kept, since RegisterProvider skips duplicate names.
      plugInManager.InstantiatePlugIns(typeof(DTMImportExportProviderAttribute));
      // Built-in providers are added in this order, each under its own Name.
      RegisterProvider(new XYZDTMImportExportProvider());
      RegisterProvider(new LidarDTMImportExportProvider());
      RegisterProvider(new InRoadsDTMImportExportProvider());
      RegisterProvider(new GeopakTinImportExportProvider());
      RegisterProvider(new GeopakDatImportExportProvider());
      RegisterProvider(new LandXMLDTMImportExportProvider());
      RegisterProvider(new MXDTMImportExportProvider());
      RegisterProvider(new DDFDTMImportExportProvider());
      RegisterProvider(new TIFDTMImportExportProvider());
      RegisterProvider(new DT0DTMImportExportProvider());
      RegisterProvider(new DT1DTMImportExportProvider());
      RegisterProvider(new DT2DTMImportExportProvider());
      RegisterProvider(new USGDEMDTMImportExportProvider());
      RegisterProvider(new SpotDTMImportExportProvider());
      RegisterProvider(new ImgDTMImportExportProvider());
      RegisterProvider(new HgtDTMImportExportProvider());
      RegisterProvider(new TwelvedXMLDTMImportExportProvider());
      }

    /// <summary>
    /// Gets the providers.
    /// </summary>
    /// <returns>Dictionary&lt;System.String, DTMImportExportProvider&gt;.</returns>
    public Dictionary<string, DTMImportExportProvider> GetProviders()
      {
      if (m_providers == null)
        {
        LoadProviders();
        }
      return m_providers;
      }

    /// <summary>
    /// Gets the instance.
    /// </summary>
    /// <returns>Instance.</returns>
    public static DTMImportExportManager Instance
      {
      get
        {
        if (s_instance == null)
          {
          s_instance = new DTMImportExportManager();
          }
        return s_instance;
        }
      }

    /// <summary>
    /// Registers the provider.
    /// </summary>
    /// <param name="provider">The provider.</param>
    public void RegisterProvider(DTMImportExportProvider provider)
      {
      Dictionary<string, DTMImportExportProvider> providers = GetProviders();
      // A duplicate name is skipped without error, and the first registration stays. A null
      // provider throws when Name is read.
      if (!providers.ContainsKey(provider.Name))
        {
        providers.Add(provider.Name, provider);
        }
      }

    /// <summary>
    /// Unregisters the provider.
    /// </summary>
    /// <param name="name">The name.</param>
    public void UnRegisterProvider(String name)
      {
      Dictionary<string, DTMImportExportProvider> providers = GetProviders();
      // Removing a name that is not registered does nothing.
      if (providers.ContainsKey(name))
        {
        providers.Remove(name);
        }
      }

    /// <summary>
    /// Providers the exists.
    /// </summary>
    /// <param name="name">The name.</param>
    /// <returns><c>true</c> if the provider is registered, <c>false</c> otherwise.</returns>
    public bool ProviderExists(String name)
      {
      Dictionary<string, DTMImportExportProvider> providers = GetProviders();
      return providers.ContainsKey(name);
      }

    /// <summary>
    /// Gets the surface names.
    /// </summary>
    /// <param name="filename">The filename.</param>
    /// <returns>List&lt;DTMImportExportDescription&gt;.</returns>
    public IEnumerable<DTMImportExportDescription> GetSurfaceNames(String filename)
      {
      List<DTMImportExportDescription> names = new List<DTMImportExportDescription>();
      // A missing file gives null, not an empty list. An existing file that no provider supports
      // gives an empty list. Every supporting provider adds its descriptions, so the result can
      // hold entries from several providers.
      if (File.Exists(filename))
        {
        foreach (KeyValuePair<string, DTMImportExportProvider> providerEntry in Instance.GetProviders())
          {
          if (providerEntry.Value.IsFileSupported(filename))
            {
            IEnumerable<DTMImportExportDescription> pnames = providerEntry.Value.GetDTMNames(filename);
            if (pnames != null)
              {
              names.AddRange(pnames);
              }
            }
          }
        return names;
        }
      return null;
      }

    /// <summary>
    /// Sets the surface names.
    /// </summary>
    /// <param name="dtmname">The dtmname.</param>
    /// <param name="dtmfilename">The dtmfilename.</param>
    /// <returns>IEnumerable&lt;DTMImportExportDescription&gt;.</returns>
    public IEnumerable<DTMImportExportDescription> SetSurfaceNames(String dtmname, String dtmfilename)
      {
      List<DTMImportExportDescription> names = new List<DTMImportExportDescription>();
      foreach (KeyValuePair<string, DTMImportExportProvider> providerEntry in Instance.GetProviders())
        {
        // Stops at the first provider that supports the target file for export, can export, and
        // returns non-null names. A provider that returns null lets the loop try the next one, and
        // if none succeeds the result is null.
        if (providerEntry.Value.IsFileSupportedForExport(dtmfilename) && providerEntry.Value.CanExport)
          {
          IEnumerable<DTMImportExportDescription> pnames = providerEntry.Value.SetDTMNames(dtmfilename, dtmname);
          if (pnames != null)
            {
            names.AddRange(pnames);
            return names;
            }
          }
        }
      return null;
      }

    /// <summary>
    /// Sets all surface names.
    /// </summary>
    /// <param name="dtmname">The dtmname.</param>
    /// <param name="dtmfilename">The dtmfilename.</param>
    /// <returns>IEnumerable&lt;DTMImportExportDescription&gt;.</returns>
    public IEnumerable<DTMImportExportDescription> SetAllSurfaceNames(String dtmname, String dtmfilename)
      {
      List<DTMImportExportDescription> names = new List<DTMImportExportDescription>();
      foreach (KeyValuePair<string, DTMImportExportProvider> providerEntry in Instance.GetProviders())
        {
        // Unlike SetSurfaceNames, there is no file-support check here. The descriptions from every
        // exporting provider are gathered, and an empty result is turned into null below.
        if (providerEntry.Value.CanExport)
          {
          IEnumerable<DTMImportExportDescription> pnames = providerEntry.Value.SetDTMNames(dtmfilename, dtmname);
          if (pnames != null)
            {
            names.AddRange(pnames);
            }
          }
        }
      if (names.Count > 0)
        {
        return names;
        }
      return null;
      }

    /// <summary>
    /// Files the dialog filter string.
    /// </summary>
    /// <param name="forImport">if set to <c>true</c> [for import].</param>
    /// <param name="allTypesText">All types text.</param>
    /// <returns>System.String.</returns>
    public String GetFileDialogFilterString(bool forImport, String allTypesText)
      {
      String filter = null;
      String allFilter = null;
      // Each qualifying provider adds a comma-separated pattern and label pair, in dictionary
      // enumeration order. For example, with importable providers "*.xyz"/"XYZ" and "*.tin"/"TIN"
      // and allTypesText "All", filter becomes "*.xyz,XYZ (*.xyz),*.tin,TIN (*.tin)" and allFilter
      // becomes "*.xyz;*.tin". The result is "*.xyz;*.tin,All,*.xyz,XYZ (*.xyz),*.tin,TIN
      // (*.tin)".
      foreach (KeyValuePair<string, DTMImportExportProvider> providerEntry in GetProviders())
        {
        DTMImportExportProvider provider = providerEntry.Value;
        if ((forImport && provider.CanImport) || (!forImport && provider.CanExport))
          {
          if (filter == null)
            {
            filter = provider.FileFilter + "," + provider.Description + " (" + provider.FileFilter + ")";
            }
          else
            {
            filter = filter + "," + provider.FileFilter + "," + provider.Description + " (" + provider.FileFilter + ")";
            }

          if (allFilter == null)
            {
            allFilter = provider.FileFilter;
            }
          else
            {
            allFilter = allFilter + ";" + provider.FileFilter;
            }
          }
        }
      // When no provider qualifies, allFilter stays null and the method returns null. When
      // allTypesText is null, the combined all-types entry is left out and only the per-provider
      // pairs are returned.
      if (allFilter != null && allTypesText != null)
        {
        if (filter == null)
          {
          filter = allFilter + "," + allTypesText;
          }
        else
          {
          // This has to be first in the multiple list so that it gets used by Geopak. 
          filter = allFilter + "," + allTypesText + "," + filter;
          }
        }
      return filter;
      }
    }
  }
