/*
 * Finds alignments in the active model and in its reference attachments, and converts between
 * station text, distances, coordinates and points along an alignment. Lookups search the active
 * model first and then the attachments that DgnAttachmentFilter lets through. Each source gets its
 * own ConsensusConnection, which is disposed before the next one opens. GetAlignmentName qualifies
 * alignments outside the active file and model as "file:model:logical:name", and any name
 * containing ':' is compared in that form. _useCache and AlignmentNames are shared static state:
 * UseCache(true) fills the list through the timed GetAlignmentNames, and AlignmentExists then
 * answers bare names from that list.
 */
namespace Common;

using Bentley.RalmeNo.GeometryModel.SDK;
using Bentley.RalmeNo.GeometryModel.SDK.Edit;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.SDK;
using Bentley.RalmeNo.SDK.Edit;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.GeometryNET;
using Bentley.Interop.MicroStationDGN;
using Bentley.MstnPlatformNET;
using static Bentley.MstnPlatformNET.InteropServices.Utilities;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Controls;

public static partial class AlignmentUtility
{

    /// <summary>
    /// Set only through UseCache. When true, AlignmentExists looks up names without ':' in
    /// AlignmentNames instead of scanning attachments.
    /// </summary>
    private static bool _useCache = false;
    /// <summary>
    /// Holds bare names, sorted. When it is filled by LoadAlignmentNames, its first entry is the
    /// empty string. LoadAlignmentNames empties the old list object and then replaces it, so a
    /// reference taken before a reload ends up empty rather than refreshed.
    /// </summary>
    public static List<string> AlignmentNames { get; private set; } = new List<string>();

    /// <summary>
    /// When caching is on, the names are loaded once. AlignmentExists then answers bare names from
    /// that list and scans attachments only for qualified names.
    /// </summary>
    public static void UseCache(bool value)
    {
        _useCache = value;
        // Turning caching off empties the list. AlignmentNames stays empty until
        // LoadAlignmentNames or AddAlignmentName runs.
        if (_useCache)
            LoadAlignmentNames();
        else
            AlignmentNames.Clear();
    }

    /// <summary>
    /// Reads "hundreds+feet" text as a plain distance. For example, "12+34.5" gives 12 * 100 + 34.5
    /// = 1234.5. Text without exactly one '+' gives 0, and a part that doesn't parse counts as 0
    /// because the TryParse results are ignored.
    /// </summary>
    private static double ConvertStationToDistance(string station)
    {
        string[] parts = station.Split('+');
        if (parts.Length != 2)
            return 0;

        double.TryParse(parts[0], out double oneHundredsOfFeet);       
        double.TryParse(parts[1], out double feet);

        return oneHundredsOfFeet * 100 + feet;
    }

    /// <summary>
    /// Order doesn't matter because of the absolute value. For example, "10+00" and "12+50" give
    /// |1000 - 1250| = 250.
    /// </summary>
    public static double DistanceBetweenStations(string fromStation, string toStation)
    {
        return Math.Abs(ConvertStationToDistance(fromStation) - ConvertStationToDistance(toStation));
    }

    /// <summary>
    /// Reloads with the empty entry included, which sorts to the front.
    /// </summary>
    public static void LoadAlignmentNames()
    {
        AlignmentNames.Clear();
        AlignmentNames = GetAlignmentNames(true);
    }

    /// <summary>
    /// Skips blank and already present names; the comparison is case-sensitive. Re-sorting after
    /// each add keeps the list in the same order GetAlignmentNames produces.
    /// </summary>
    public static void AddAlignmentName(string name)
    {
        if (string.IsNullOrWhiteSpace(name))
            return;

        if (AlignmentNames.Contains(name))
            return;

        AlignmentNames.Add(name);
        AlignmentNames.Sort();
    }

    /// <summary>
    /// An alignment without a name counts as not found, so the search moves on to the next source.
    /// </summary>
    private static bool IsValidAlignment(Alignment alignment)
    {
        if (alignment == null) return false;
        if (string.IsNullOrWhiteSpace(alignment.Name)) return false;
        return true;
    }

    /// <summary>
    /// A child element is resolved through its parent before the alignment is built. The active
    /// model is tried first, then each filtered attachment, and the first named alignment is
    /// returned. Null means no source produced one.
    /// </summary>
    public static Alignment CreateFromElement(Bentley.DgnPlatformNET.Elements.Element element)
    {
        if (element == null) return null;

        using (ConsensusConnection cc = new ConsensusConnection(Session.Instance.GetActiveDgnModelRef()))
        {
            Alignment alignment = element.ParentElement == null ? Alignment.CreateFromElement(cc, element) : Alignment.CreateFromElement(cc, element.ParentElement);
            if (IsValidAlignment(alignment))
                return alignment;
        }

        List<DgnAttachment> attachments = DesignModelUtility.GetFilteredDgnAttachmentsFromActiveDgnModel(DgnAttachmentFilter);

        foreach (DgnAttachment attachment in attachments)
        {
            using (ConsensusConnection cc = new ConsensusConnection(attachment))
            {
                Alignment alignment = element.ParentElement == null ? Alignment.CreateFromElement(cc, element) : Alignment.CreateFromElement(cc, element.ParentElement);
                if (IsValidAlignment(alignment))
                    return alignment;
            }
        }

        return null;
    }

    /// <summary>
    /// Attachments whose file is missing are dropped before any connection is opened on them.
    /// </summary>
    private static bool DgnAttachmentFilter(DgnAttachment attachment)
    {
        return !attachment.IsMissingFile;
    }

    /// <summary>
    /// Returns the bare name only when the alignment's model name, default reference logical name
    /// and file name all equal the active ones. Otherwise it builds a qualified name. For example,
    /// "CL" in model "Design" of "roads.dgn", referenced as "R1", gives "roads.dgn:Design:R1:CL".
    /// </summary>
    public static string GetAlignmentName(Alignment alignment)
    {
        if (alignment == null)
            return string.Empty;

        var model = alignment.DgnModel;

        string currentModelName      = model.GetModelInfo().Name;
        var currentModelDefaultRefLogical = model.GetModelInfo().DefaultRefLogical;
        string currentFile           = model.GetDgnFile().GetFileName();
        // Drops the directory so the file name can be compared with the active design file's Name.
        currentFile = System.IO.Path.GetFileName(currentFile);
        string currentName           = alignment.Name;

        string activeFile            = ComApp.ActiveDesignFile.Name;
        string activeModelName       = ComApp.ActiveModelReference.Name;
        string activeModelDefaultRefLogical = ComApp.ActiveModelReference.DefaultLogicalName;

        // All three must match, so an alignment in another model of the same file still gets the
        // qualified form.
        if (currentModelName == activeModelName && currentModelDefaultRefLogical == activeModelDefaultRefLogical && currentFile == activeFile)
            return currentName;

        return String.Format("{0}:{1}:{2}:{3}", currentFile, currentModelName, currentModelDefaultRefLogical, currentName);
    }

    /// <summary>
    /// Blank input gives null. A qualified name skips the active model and is compared only with
    /// the GetAlignmentName form of attachment alignments. In attachments, bare names must match
    /// exactly, with no substring pass.
    /// </summary>
    public static Alignment FindAlignmentByName(string name)
    {
        if (string.IsNullOrWhiteSpace(name))
            return null;

        // A bare name is tried in the active model first, exactly and then by substring, so "CL"
        // can return "CL-2" before any exact match in an attachment.
        if (!name.Contains(":")) // search the active dgn file first for local alignments
        {
            using (ConsensusConnection cc = new ConsensusConnection(Session.Instance.GetActiveDgnModelRef()))
            {
                // Only the active geometric model is searched here. SetCurrentAlignmentFromName
                // instead walks every model of the active connection.
                GeometricModel model = cc.GetActiveGeometricModel();
                if (model != null)
                {
                    foreach (var alignment in model.Alignments)
                    {
                        if (alignment.Name == name)
                            return alignment;
                    }
                    // The substring pass returns the first match in enumeration order, so several
                    // candidates resolve to whichever comes first.
                    foreach (var alignment in model.Alignments)
                    {
                        if (alignment.Name.Contains(name))
                            return alignment;               
                    }
                }
            }
        }

        List<DgnAttachment> attachments = DesignModelUtility.GetFilteredDgnAttachmentsFromActiveDgnModel(DgnAttachmentFilter);

        foreach (DgnAttachment attachment in attachments)
        {
            using (ConsensusConnection cc = new ConsensusConnection(attachment))
            {
                List<GeometricModel> models = cc.GetAllGeometricModels();
                foreach (GeometricModel model in models)
                {                    
                    foreach (var alignment in model.Alignments)
                    {
                        // A ':' in the input selects the qualified comparison; otherwise the raw
                        // alignment name is compared.
                        string test = name.Contains(":") ? GetAlignmentName(alignment) : alignment.Name;
                        if (name == test)
                            return alignment;
                    }
                }
            }
        }

        return null;
    }

    /// <summary>
    /// Returns alignments keyed by bare name in sorted order. Only alignments whose FeatureName
    /// appears among the "Alignment" feature definitions are kept. The first alignment found for a
    /// name wins, so active-file entries take precedence over attachment entries. includeEmptyName
    /// adds an "" key mapped to null, which sorts first.
    /// </summary>
    public static SortedDictionary<string, Alignment> GetAlignments(bool includeEmptyName = false)
    {
        SortedDictionary<string, Alignment> alignments = new SortedDictionary<string, Alignment>();
        if (includeEmptyName)
            alignments.Add(string.Empty, null);

        using (WaitCursor cursor = new WaitCursor(false, false))
        {
            List<string> alignmentFeatureNames = new List<string>();

            using (ConsensusConnection cc = new ConsensusConnection(Session.Instance.GetActiveDgnModelRef()))
            {
                ConsensusConnectionEdit cce = ConsensusConnectionEdit.GetActive();
                FeatureDefinitionManager fdm = FeatureDefinitionManager.Instance;
                alignmentFeatureNames.AddRange(fdm.GetFeatureDefinitions(cce, "Alignment"));
                alignmentFeatureNames.Sort();
            }

            using (ConsensusConnection cc = new ConsensusConnection(Session.Instance.GetActiveDgnModelRef()))
            {
                List<GeometricModel> models = cc.GetAllGeometricModels();
                foreach (GeometricModel model in models)
                {
                    foreach (Alignment alignment in model.Alignments)
                    {
                        // The ContainsKey check matters because SortedDictionary.Add throws on a
                        // duplicate key. Names repeated across models or files would otherwise
                        // stop the scan.
                        if (!alignments.ContainsKey(alignment.Name) && alignmentFeatureNames.Contains(alignment.FeatureName))
                            alignments.Add(alignment.Name, alignment);
                    }
                }
            }

            List<DgnAttachment> attachments = DesignModelUtility.GetFilteredDgnAttachmentsFromActiveDgnModel(DgnAttachmentFilter);

            foreach (DgnAttachment attachment in attachments)
            {
                using (ConsensusConnection cc = new ConsensusConnection(attachment))
                {
                    List<GeometricModel> models = cc.GetAllGeometricModels();
                    foreach (GeometricModel model in models)
                    {
                        foreach (Alignment alignment in model.Alignments)
                        {
                            // Same filter as for the active file. Attachment alignments whose name
                            // is already a key are ignored.
                            if (!alignments.ContainsKey(alignment.Name) && alignmentFeatureNames.Contains(alignment.FeatureName))
                                alignments.Add(alignment.Name, alignment);
                        }
                    }
                }
            }
        }
        return alignments;
    }

    /// <summary>
    /// Matches the target against each item's ToString text. When nothing matches, FindIndex gives
    /// -1, which clears the selection. An empty combo box returns early and keeps its current
    /// state.
    /// </summary>
    public static void SetAlignmentComboboxSelection(ComboBox cb, string name)
    {
        if (cb.Items.Count == 0)
            return;

        List<string> sortedAlignmentNames = new List<string>();

        foreach (object item in cb.Items)
        {
            sortedAlignmentNames.Add(item.ToString());
        }

        cb.SelectedIndex = sortedAlignmentNames.FindIndex(x => x.Equals(name));
    }

    /// <summary>
    /// Each call runs a full timed scan, and the blank entry from includeEmptyName becomes the
    /// first item.
    /// </summary>
    public static void SetAlignmentNames(ComboBox cb)
    {
        cb.Items.Clear();
        List<string> alignmentNames = GetAlignmentNames(true);
        foreach (string name in alignmentNames)
        {
            cb.Items.Add(name);
        }
    }

    /// <summary>
    /// A blank name sets a to null and returns true, so "no alignment" counts as a valid choice.
    /// When nothing matches, the method returns false and leaves a unchanged. Local matches are
    /// exact first and then by substring; attachment matches are exact, in bare or qualified form.
    /// </summary>
    public static bool SetCurrentAlignmentFromName(string name, ref Alignment a)
    {
        //get a list of all alignments from active dgn file
        if (string.IsNullOrWhiteSpace(name))
        {
            a = null;
            return true;
        }

        using (ConsensusConnection cc = new ConsensusConnection(Session.Instance.GetActiveDgnModelRef()))
        {
            List<GeometricModel> models = cc.GetAllGeometricModels();
            // Local alignments match an exact name first, then by substring, so the first name
            // containing the text is chosen.
            foreach (GeometricModel model in models)
            {
                foreach (Alignment alignment in model.Alignments)
                {
                    if (alignment.Name == name)
                    {
                        a = alignment;
                        return true;
                    }
                }
            }
            foreach (GeometricModel model in models)
            {
                foreach (Alignment alignment in model.Alignments)
                {
                    if (alignment.Name.Contains(name))
                    {
                        a = alignment;
                        return true;
                    }
                }
            }
        }

        List<DgnAttachment> attachments = DesignModelUtility.GetFilteredDgnAttachmentsFromActiveDgnModel(DgnAttachmentFilter);

        foreach (DgnAttachment attachment in attachments)
        {
            using (ConsensusConnection cc = new ConsensusConnection(attachment))
            {
                List<GeometricModel> models = cc.GetAllGeometricModels();
                foreach (GeometricModel model in models)
                {
                    foreach (Alignment alignment in model.Alignments)
                    {
                        // As in FindAlignmentByName, a ':' selects comparison against the
                        // qualified name.
                        string test = name.Contains(":") ? GetAlignmentName(alignment) : alignment.Name;
                        if (name == test)
                        {
                            a = alignment;
                            return true;
                        }
                    }
                }
            }
        }

        return false;
    }

    /// <summary>
    /// Subscribed only while GetAlignmentNames runs, so TimerManager report lines go to the trace
    /// log.
    /// </summary>
    private static void WriteTimerReport(string msg)
    {
        LogUtility.LogTrace(msg);
    }

    /// <summary>
    /// Counts calls to label each timing report. The count only grows.
    /// </summary>
    private static int _timingIndex = 0;

    /// <summary>
    /// The shared TimerManager is reset and the handler attached before timing, and the handler is
    /// removed after Report. Without the removal, each call would add another subscription and
    /// repeat every report line.
    /// </summary>
    public static List<string> GetAlignmentNames(bool includeEmptyName = false)
    {
        List<string> alignments = new List<string>();
        TimerManager.Reset();
        TimerManager.WriteLine += WriteTimerReport;
        TimerManager.Description = string.Format("AlignmentUtility.GetAlignmentNames({0})", _timingIndex);
        TimerManager.StartTiming();

        using (NamedTimer timer = TimerManager.CreateTimer(string.Format("AlignmentUtility.getAlignmentNames({0})", _timingIndex)))
        {
            alignments = getAlignmentNames(includeEmptyName);
        }

        TimerManager.StopTiming();
        TimerManager.Report();
        TimerManager.WriteLine -= WriteTimerReport;
        _timingIndex++;
        return alignments;
    }

    /// <summary>
    /// Collects bare names of alignments whose feature is Alignment\Baseline or
    /// Alignment\Centerline from the active connection and every filtered attachment. The result
    /// has no duplicates and is sorted. Each attachment is timed separately under its file name.
    /// </summary>
    private static List<string> getAlignmentNames(bool includeEmptyName = false)
    {
        List<string> alignments = new List<string>();
        if (includeEmptyName)
            alignments.Add(string.Empty);

        ConsensusConnectionEdit cc = ConsensusConnectionEdit.GetActive();

        using (NamedTimer timer = TimerManager.CreateTimer("MasterFile"))
        {
            List<GeometricModel> models = cc.GetAllGeometricModels();
            foreach (GeometricModel model in models)
            {
                foreach (Alignment alignment in model.Alignments)
                {
                    if (!alignments.Contains(alignment.Name))
                    {
                        // ToLower makes the feature match case-insensitive. The doubled backslash
                        // in the literal is a single '\' in the compared text.
                        if (alignment.FeatureName.ToLower() == "alignment\\baseline" || alignment.FeatureName.ToLower() == "alignment\\centerline")
                            alignments.Add(alignment.Name);
                    }
                }
            }
        }

        List<DgnAttachment> attachments = DesignModelUtility.GetFilteredDgnAttachmentsFromActiveDgnModel(DgnAttachmentFilter);
        foreach (DgnAttachment attachment in attachments)
        {
            using (NamedTimer timer = TimerManager.CreateTimer(attachment.AttachFileName))
            {
                using (ConsensusConnection cc2 = new ConsensusConnection(attachment))
                {
                    List<GeometricModel> models = cc2.GetAllGeometricModels();
                    foreach (GeometricModel model in models)
                    {
                        foreach (Alignment alignment in model.Alignments)
                        {
                            if (!alignments.Contains(alignment.Name))
                            {
                                if (alignment.FeatureName.ToLower() == "alignment\\baseline" || alignment.FeatureName.ToLower() == "alignment\\centerline")
                                    alignments.Add(alignment.Name);
                            }
                        }
                    }
                }
            }
        }

        // Sorting puts the optional empty entry first, since "" orders before every other string.
        alignments.Sort();
        return alignments;
    }

    /// <summary>
    /// A null name counts as bare. With caching off, a bare name matches only when GetAlignmentName
    /// returns the bare form for an attachment alignment.
    /// </summary>
    public static bool AlignmentExists(string name)
    {
        // In cached mode bare names are looked up in the cached list, which holds bare names only.
        // Otherwise only attachments are scanned, using qualified names.
        if (_useCache && !(name?.Contains(":") ?? false))
            return AlignmentNames.Contains(name);

        List<DgnAttachment> attachments = DesignModelUtility.GetFilteredDgnAttachmentsFromActiveDgnModel(DgnAttachmentFilter);

        foreach (DgnAttachment attachment in attachments)
        {
            using (ConsensusConnection cc = new ConsensusConnection(attachment))
            {
                List<GeometricModel> models = cc.GetAllGeometricModels();
                foreach (GeometricModel model in models)
                {
                    foreach (Alignment alignment in model.Alignments)
                    {
                        string test = GetAlignmentName(alignment);
                        if (name == test)
                            return true;
                    }
                }
            }
        }

        return false;
    }

    /// <summary>
    /// Multiplies by the master-units-to-meters factor. For example, with a factor of 0.3048, 100
    /// gives 30.48.
    /// </summary>
    public static double ConvertMasterToMeter(double masterValue)
    {
        return masterValue * Bentley.RalmeNo.Formatting.FormatSettingsConstants.GetMasterUnitsToMeters();
    }

    public static double ConvertMeterToMaster(double meterValue)
    {
        return meterValue / Bentley.RalmeNo.Formatting.FormatSettingsConstants.GetMasterUnitsToMeters();
    }

    /// <summary>
    /// The point comes in master units and is converted to meters before projection onto the linear
    /// geometry with a 0.0001 tolerance. The projected point is then formatted at the given
    /// precision.
    /// </summary>
    public static string GetStation(Alignment alignment, DPoint3d point, int precision)
    {
        if (alignment == null)
            return string.Empty;

        DPoint3d DPoint3d = new DPoint3d(ConvertMasterToMeter(point.X), ConvertMasterToMeter(point.Y), ConvertMasterToMeter(point.Z));
        LinearPoint lp = alignment.LinearGeometry.ProjectPointOnPerpendicular(DPoint3d, 0.0001);      // meters
        return GetStationFromPoint(alignment, lp, precision);
    }

    /// <summary>
    /// Samples the alignment every 0.1 m and formats each sample at precision 0. Many samples share
    /// the same station text, and only the first sample for each text is kept.
    /// </summary>
    public static Dictionary<string, LinearPoint> GetAlignmentStations(Alignment alignment)
    {
        Dictionary<string, LinearPoint> stations = new Dictionary<string, LinearPoint>();
        using (WaitCursor cursor = new WaitCursor(false, false))
        {
            int precision = 0;
            double stepSize = 0.1;  // meters
            foreach (LinearPoint lp in alignment.LinearGeometry.StrokeByStep(stepSize, StrokingByStepMethod.Disabled))
            {
                string station = GetStationFromPoint(alignment, lp, precision);
                if (!stations.ContainsKey(station))
                    stations.Add(station, lp);
            }
        }

        return stations;
    }

    /// <summary>
    /// Uses precision 0. ValidStation splits this text on '+', so its parsing depends on this
    /// format.
    /// </summary>
    public static string GetStartStation(Alignment alignment)
    {
        return alignment == null ? string.Empty : GetStationFromPoint(alignment, alignment.LinearGeometry.StartPoint, 0);
    }

    public static string GetEndStation(Alignment alignment)
    {
        return alignment == null ? string.Empty : GetStationFromPoint(alignment, alignment.LinearGeometry.EndPoint, 0);
    }

    /// <summary>
    /// A name that FindAlignmentByName can't resolve yields an empty string.
    /// </summary>
    public static string GetStartStation(string alignmentName)
    {
        return GetStartStation(FindAlignmentByName(alignmentName));
    }

    public static string GetEndStation(string alignmentName)
    {
        return GetEndStation(FindAlignmentByName(alignmentName));
    }

    /// <summary>
    /// Parses the station with the active model's station format settings into a distance along the
    /// alignment. It then takes the point at that distance with zero offset.
    /// </summary>
    public static LinearPoint GetLinearPointFromStation(Alignment alignment, string station)
    {
        StationFormatSettings styleFormat = StationFormatSettings.GetStationFormatSettingsForModel(Session.Instance.GetActiveDgnModel());
        StationingFormatter formatter = new StationingFormatter(alignment);
        double distanceOffset = formatter.ParseStation(station, styleFormat);
        LinearPoint point3d = alignment.LinearGeometry.GetPointAtDistanceOffset(distanceOffset, offset: 0.0);
        return point3d;                 // meters
    }

    /// <summary>
    /// Same parse as GetLinearPointFromStation, with the point's meter coordinates converted back
    /// to master units.
    /// </summary>
    public static DPoint3d GetCoordinatesFromStation(Alignment alignment, string station)
    {
        StationFormatSettings styleFormat = StationFormatSettings.GetStationFormatSettingsForModel(Session.Instance.GetActiveDgnModel());
        StationingFormatter formatter = new StationingFormatter(alignment);
        double distanceOffset = formatter.ParseStation(station, styleFormat);
        LinearPoint point3d = alignment.LinearGeometry.GetPointAtDistanceOffset(distanceOffset, offset: 0.0);
        return new DPoint3d() { X = ConvertMeterToMaster(point3d.Coordinates.X), Y = ConvertMeterToMaster(point3d.Coordinates.Y), Z = ConvertMeterToMaster(point3d.Coordinates.Z) };
    }

    /// <summary>
    /// When the alignment isn't found, the method returns false and bIsValidFormat stays false.
    /// </summary>
    public static bool ValidStation(string alignmentName, string station, out bool bIsValidFormat)
    {
        bIsValidFormat = false;
        Alignment alignment = FindAlignmentByName(alignmentName);
        if (null == alignment)
            return false;
        return ValidStation(alignment, station, out bIsValidFormat);
    }

    /// <summary>
    /// Compares the hundreds and feet parts separately with the start and end stations. For
    /// example, with start "10+00" and end "15+50", "12+30" is valid, "15+60" fails because 60 &gt;
    /// 50, and "9+99" is out of range. A null alignment returns false but leaves bIsValidFormat
    /// true.
    /// </summary>
    public static bool ValidStation(Alignment alignment, string station, out bool bIsValidFormat)
    {
        bool valid = false;
        bIsValidFormat = true;

        if (alignment == null)
            return valid;

        try
        {
            //get the stations start station
            string startStation = GetStartStation(alignment);
            double startStationFeet = Convert.ToDouble(startStation.Split('+')[1]);
            int startStationOneHundredthsOfFeet = Convert.ToInt32(startStation.Split('+')[0]);

            //get the stations end station
            string endStation = GetEndStation(alignment);
            double endStationFeet = Convert.ToDouble(endStation.Split('+')[1]);
            int endStationOneHundredthsOfFeet = Convert.ToInt32(endStation.Split('+')[0]);

            //get the stations feet and 100s of feet
            double stationFeet = Convert.ToDouble(station.Split('+')[1]);
            int stationOneHundredthsOfFeet = Convert.ToInt32(station.Split('+')[0]);

            //Check if the user begin station is in between the begin and end stations
            if (stationOneHundredthsOfFeet >= startStationOneHundredthsOfFeet && stationOneHundredthsOfFeet <= endStationOneHundredthsOfFeet)
            {
                //check if the user is in between the begin and end stations in feet for the exact same 
                if (stationOneHundredthsOfFeet == startStationOneHundredthsOfFeet && stationOneHundredthsOfFeet == endStationOneHundredthsOfFeet)
                {
                    // When start and end share a hundreds value, the feet must lie between both
                    // bounds.
                    if (stationFeet >= startStationFeet && stationFeet <= endStationFeet)
                    {
                        valid = true;
                    }
                    else
                    {
                        valid = false;
                    }
                }
                else if (stationOneHundredthsOfFeet == startStationOneHundredthsOfFeet)
                {
                    // At the start's hundreds value only the lower feet bound applies; the end
                    // bound is covered by the hundreds check.
                    if (stationFeet >= startStationFeet)
                    {
                        valid = true;
                    }
                }
                else if (stationOneHundredthsOfFeet == endStationOneHundredthsOfFeet)
                {
                    if (stationFeet <= endStationFeet)
                    {
                        valid = true;
                    }
                }
                else
                {
                    valid = true;
                }
            }
        }
        catch (Exception ex)
        {
            // Text without a '+' or with non-numeric parts lands here. The method then returns
            // false and marks the format invalid.
            bIsValidFormat = false;
            LogUtility.LogEx(ex);
        }



        return valid;
    }

    public static Alignment GetAlignment(Bentley.Interop.MicroStationDGN.Element dgnElement)
    {
        // Converts the interop element through ElementUtility before building the alignment.
        return GetAlignment(ElementUtility.GetElement(dgnElement));     
    }

    /// <summary>
    /// Uses only the active edit connection, with no attachment fallback as in CreateFromElement.
    /// The result isn't checked for a name.
    /// </summary>
    public static Alignment GetAlignment(Bentley.DgnPlatformNET.Elements.Element element)
    {
        Alignment alignment = null;
        if (element == null)
            return alignment;

        ConsensusConnectionEdit cc = ConsensusConnectionEdit.GetActive();
        alignment = element.ParentElement == null ? Alignment.CreateFromElement(cc, element) : Alignment.CreateFromElement(cc, element.ParentElement);

        return alignment;
    }

}
