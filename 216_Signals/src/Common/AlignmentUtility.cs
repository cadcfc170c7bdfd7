using Bentley.RalmeNo.GeometryModel.SDK;
using Bentley.RalmeNo.GeometryModel.SDK.Edit;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.SDK;
using Bentley.RalmeNo.SDK.Edit;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.GeometryNET;
using Bentley.MstnPlatformNET;
using static Bentley.MstnPlatformNET.InteropServices.Utilities;
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Controls;

namespace Common
{
    /// <summary>
    /// Finds road alignments by name in the active model and its attached files, and converts
    /// between station labels, distances along an alignment and coordinates in master units.
    /// </summary>
    internal static class AlignmentUtility
    {
        /// <summary>
        /// When true, AlignmentExists answers bare names from AlignmentNames and does not open the
        /// drawing for them, so the list has to be reloaded after alignments are added or renamed.
        /// </summary>
        private static bool _useCache = false;

        /// <summary>
        /// Turning the cache on loads the names straight away. Turning it off empties the list, so
        /// AlignmentNames is empty whenever the cache is off.
        /// </summary>
        public static void UseCache(bool value)
        {
            _useCache = value;
            if (_useCache)
                LoadAlignmentNames();
            else
                AlignmentNames.Clear();
        }

        /// <summary>
        /// Sorted names of baseline and centerline alignments. With the cache loaded, the first
        /// entry is an empty string.
        /// </summary>
        public static List<string> AlignmentNames { get; private set; } = new List<string>();

        /// <summary>
        /// This return a value to be used to caculate a distance between 2 stations, for sorting stations
        /// this should return a value that takes into account the hundredth etc (north american ft)
        /// </summary>
        private static double ConvertStationToDistance(string station)
        {
            // Only "hundreds+remainder" labels are accepted. Any other shape, including an empty
            // string, counts as distance 0.
            string[] split = station.Split('+');
            if (split.Length != 2)
                return 0;

            double hundredth;
            // A part that fails to parse is read as 0, so "x+50" gives 50.
            double.TryParse(split[0], out hundredth);

            double remainder;
            double.TryParse(split[1], out remainder);
            // Example: "12+34.5" gives 12 * 100 + 34.5 = 1234.5. A negative label such as "-1+99"
            // gives -100 + 99 = -1.
            return hundredth * 100 + remainder;
        }

        /// <summary>
        /// Get the distance in Units between 2 Stations
        /// </summary>
        /// <param name="fromStation">The from station name</param>
        /// <param name="toStation">The to station name</param>
        /// <returns></returns>
        public static double DistanceBetweenStations(string fromStation, string toStation)
        {
            // Both labels go through the same parsing, so any malformed label is treated as
            // distance 0 and the result becomes that label's distance from zero.
            double fromDistance = ConvertStationToDistance(fromStation);
            double toDistance = ConvertStationToDistance(toStation);
            // The absolute value means the order of the two stations does not matter. For example,
            // 1+50 and 3+00 are 150 apart either way round.
            return Math.Abs(fromDistance - toDistance);
        }

        public static void LoadAlignmentNames()
        {
            AlignmentNames.Clear();
            // The list is replaced by a fresh one, so anything added earlier through
            // AddAlignmentName is dropped.
            AlignmentNames = GetAlignmentNames(true);
        }

        public static void AddAlignmentName(string name)
        {
            if (string.IsNullOrWhiteSpace(name))
                return;
            // Duplicate names are skipped, so each name appears only once.
            if (AlignmentNames.Contains(name))
                return;

            AlignmentNames.Add(name);
            // The list is sorted again after every addition so it stays ordered like the one
            // GetAlignmentNames returns.
            AlignmentNames.Sort();
        }

        /// <summary>
        /// An alignment counts as usable only if it exists and has a name that is not blank.
        /// </summary>
        private static bool IsValidAlignment(Alignment alignment)
        {
            if (alignment == null)
                return false;
            if (string.IsNullOrWhiteSpace(alignment.Name))
                return false;
            return true;
        }

        /// <summary>
        /// Get the alignment from an Element.
        /// </summary>
        /// <param name="element">The Element.</param>
        /// <returns>The alignment associated with the element</returns>
        /// <remarks>Pass an element and get its alignment</remarks>
        public static Alignment CreateFromElement(Element element)
        {
            if (element == null)
                return null;

            // First check the active design file - MasterFile/AnyFile
            using (ConsensusConnection connection = new ConsensusConnection(Session.Instance.GetActiveDgnModelRef()))
            {
                // When the element has a parent, the alignment is looked up from the parent rather
                // than the element itself.
                Alignment align = element.ParentElement == null ? Alignment.CreateFromElement(connection, element) : Alignment.CreateFromElement(connection, element.ParentElement);
                if (IsValidAlignment(align))
                {
                    // A match in the active model wins, and attachments are only checked after it.
                    return align;
                }
            }

            // Then all the sub-files - AttachFiles
            List<DgnAttachment> attachments = DesignModelUtility.GetFilteredDgnAttachmentsFromActiveDgnModel(DgnAttachmentFilter);
            // Attachments are searched in the order they are listed, and the first usable
            // alignment found is returned.
            foreach (DgnAttachment attachment in attachments)
            {
                using (ConsensusConnection connection2 = new ConsensusConnection(attachment))
                {
                    Alignment align = element.ParentElement == null ? Alignment.CreateFromElement(connection2, element) : Alignment.CreateFromElement(connection2, element.ParentElement);
                    if (IsValidAlignment(align))
                    {
                        return align;
                    }
                }
            }

            return null;
        }

        private static bool DgnAttachmentFilter(DgnAttachment attachment)
        {
            // Attachments whose file cannot be found are left out, because no connection can be
            // opened on them.
            return !attachment.IsMissingFile;
        }

        /// <summary>
        /// Gets the Alignment Name.
        /// </summary>
        /// <param name="alignment">The alignment.</param>
        /// <returns>The alignment name, formatted if outside the active design file.</returns>
        /// <remarks>Gets the Alignment Name. If the alignment is in an Attachment Dgn File the name will be formatted an DesignFile:Attachment:ModelName</remarks>
        public static string GetAlignmentName(Alignment alignment)
        {
            if (alignment == null)
                return string.Empty;

            DgnModel alignmentModel = alignment.DgnModel;

            // The model name and its default logical name both have to match the active reference,
            // along with the file name, for the short name to be used.
            string alignmentModelName = alignmentModel.GetModelInfo().Name;
            string alignmentDefinitionName = alignmentModel.GetModelInfo().DefaultRefLogical;

            DgnFile alignmentDgnFile = alignmentModel.GetDgnFile();
            string alignmentDesignFileName = alignmentDgnFile.GetFileName();
            // Only the file name is compared, without its folder, so two files with the same name
            // in different folders count as a match.
            alignmentDesignFileName = Path.GetFileName(alignmentDesignFileName);

            string alignmentName = alignment.Name;
            string activeDesignFileName = ComApp.ActiveDesignFile.Name;
            string activeModelName = ComApp.ActiveModelReference.Name;
            string activeDefinitionName = ComApp.ActiveModelReference.DefaultLogicalName;

            if (alignmentModelName == activeModelName && alignmentDefinitionName == activeDefinitionName && alignmentDesignFileName == activeDesignFileName)
                return alignmentName;

            // Example: "Road.dgn:Design:Ref1:CL-1". This is the form that the name lookups
            // recognise because it contains a colon.
            return string.Format("{0}:{1}:{2}:{3}", alignmentDesignFileName, alignmentModelName, alignmentDefinitionName, alignmentName);
        }

        public static Alignment FindAlignmentByName(string name)
        {
            if (string.IsNullOrWhiteSpace(name))
                return null;

            // A colon means the name is in the qualified form built by GetAlignmentName. Such
            // names are matched exactly against attachments only.
            bool hasDesignFileInName = name.Contains(":");
            List<DgnAttachment> attachments;

            if (!name.Contains(":"))
            {
                using (ConsensusConnection connection = new ConsensusConnection(Session.Instance.GetActiveDgnModelRef()))
                {
                    GeometricModel activeModel = connection.GetActiveGeometricModel();

                    // In the active model an exact name wins. Otherwise this is a substring match,
                    // so "CL" finds the first alignment whose name contains it, such as "CL-1".
                    // Without an active geometric model only the attachments are searched.
                    if (activeModel != null)
                    {
                        foreach (Alignment alignment in activeModel.Alignments)
                        {
                            if (alignment.Name == name)
                                return alignment;
                        }
                        foreach (Alignment alignment in activeModel.Alignments)
                        {
                            if (alignment.Name.Contains(name))
                            {
                                return alignment;
                            }
                        }
                    }
                }
            }

            attachments = DesignModelUtility.GetFilteredDgnAttachmentsFromActiveDgnModel(DgnAttachmentFilter);
            foreach (DgnAttachment attachment in attachments)
            {
                using (ConsensusConnection connection = new ConsensusConnection(attachment))
                {
                    GeometricModel[] models = connection.GetAllGeometricModels();
                    foreach (GeometricModel geometry in models)
                    {
                        foreach (Alignment alignment in geometry.Alignments)
                        {
                            // In attachments the name must match exactly, either in the qualified
                            // form or as the plain name.
                            string n = hasDesignFileInName ? GetAlignmentName(alignment) : alignment.Name;
                            if (name == n)
                                return alignment;
                        }
                    }
                }
            }

            return null;
        }

        public static SortedDictionary<string, Alignment> GetAlignments(bool includeEmptyName = false)
        {
            SortedDictionary<string, Alignment> sortedAlignments = new SortedDictionary<string, Alignment>();
            // An empty-string key paired with null gives a blank first choice. Because the
            // dictionary is sorted, this entry always comes first.
            if (includeEmptyName)
                sortedAlignments.Add("", null);
            using (new WaitCursor())
            {
                List<string> alignmentNames = new List<string>();
                using (ConsensusConnection connection = new ConsensusConnection(Session.Instance.GetActiveDgnModelRef()))
                {
                    ConsensusConnectionEdit active = ConsensusConnectionEdit.GetActive();
                    FeatureDefinitionManager feature = FeatureDefinitionManager.Instance;
                    // Only alignments whose feature definition is of the "Alignment" type are
                    // kept. The names are sorted here, but lookups use a plain Contains.
                    alignmentNames.AddRange(feature.GetFeatureDefinitions(active, "Alignment"));
                    alignmentNames.Sort();
                }

                using (ConsensusConnection connection = new ConsensusConnection(Session.Instance.GetActiveDgnModelRef()))
                {
                    GeometricModel[] array = connection.GetAllGeometricModels();

                    foreach (GeometricModel geometricModel in array)
                    {
                        foreach (Alignment alignment in geometricModel.Alignments)
                        {
                            // When two alignments share a name, the one found first is kept, and
                            // the active file is searched before attachments.
                            if (sortedAlignments.ContainsKey(alignment.Name))
                                continue;

                            if (alignmentNames.Contains(alignment.FeatureName))
                                sortedAlignments.Add(alignment.Name, alignment);
                        }
                    }
                }

                List<DgnAttachment> attachments = DesignModelUtility.GetFilteredDgnAttachmentsFromActiveDgnModel(DgnAttachmentFilter);
                foreach (DgnAttachment attachment in attachments)
                {
                    using (ConsensusConnection connection = new ConsensusConnection(attachment))
                    {
                        GeometricModel[] array = connection.GetAllGeometricModels();
                        foreach (GeometricModel geometricModel in array)
                        {
                            foreach (Alignment alignment in geometricModel.Alignments)
                            {
                                if (sortedAlignments.ContainsKey(alignment.Name))
                                    continue;

                                if (alignmentNames.Contains(alignment.FeatureName))
                                    sortedAlignments.Add(alignment.Name, alignment);
                            }
                        }
                    }
                }
            }
            return sortedAlignments;
        }

        public static void SetAlignmentComboboxSelection(ComboBox cb, string name)
        {
            // Does nothing on an empty list. If the name is not found, FindIndex returns -1 and
            // the selection is cleared.
            if (0 == cb.Items.Count)
                return;

            List<string> list = new List<string>();
            foreach (object item in cb.Items)
                list.Add(item.ToString());

            // Items are compared by their ToString text, using an exact and case-sensitive match.
            cb.SelectedIndex = list.FindIndex(x => x.Equals(name));
        }

        /// <summary>
        /// Populate the combobox for alignment names
        /// </summary>
        /// <param name="cb">The combobox</param>
        /// <remarks>Populate the combobox with the alignment names</remarks>
        public static void SetAlignmentNames(ComboBox cb)
        {
            cb.Items.Clear();
            // Builds the list fresh from the drawing on every call rather than reading the cache,
            // and starts it with an empty entry.
            List<string> alignments = GetAlignmentNames(true);
            foreach (string alignment in alignments)
                cb.Items.Add(alignment);
        }

        /// <summary>
        /// Set the current alignment based upon the alignment name.
        /// Search active master then attached files in the active design file for a name match.
        /// </summary>
        /// <param name="name">The alignment name</param>
        /// <param name="alignment">The alignment matching the alignment name</param>
        /// <returns>Returns true or false if a match was found</returns>
        /// <remarks>Find an alignment by its name, searching the active master file then the attach dgn files.</remarks>
        public static bool SetCurrentAlignmentFromName(string name, ref Alignment alignment)
        {
            // A blank name clears the alignment and still reports success, so the caller can treat
            // it as choosing no alignment.
            if (string.IsNullOrWhiteSpace(name))
            {
                alignment = null;
                return true;
            }
            using (ConsensusConnection connection = new ConsensusConnection(Session.Instance.GetActiveDgnModelRef()))
            {
                GeometricModel[] models = connection.GetAllGeometricModels();
                // In the active model an exact name wins. Otherwise this is a substring match, and
                // the first alignment whose name contains the text wins.
                foreach (GeometricModel geometry in models)
                {
                    foreach (Alignment align in geometry.Alignments)
                    {
                        if (align.Name == name)
                        {
                            alignment = align;
                            return true;
                        }
                    }
                }
                foreach (GeometricModel geometry in models)
                {
                    foreach (Alignment align in geometry.Alignments)
                    {
                        if (align.Name.Contains(name))
                        {
                            alignment = align;
                            return true;
                        }
                    }
                }
            }

            List<DgnAttachment> attachments = DesignModelUtility.GetFilteredDgnAttachmentsFromActiveDgnModel(DgnAttachmentFilter);
            foreach (DgnAttachment attachment in attachments)
            {
                using (var connection = new ConsensusConnection(attachment))
                {
                    GeometricModel[] models = connection.GetAllGeometricModels();
                    foreach (GeometricModel geometry in models)
                    {
                        foreach (Alignment align in geometry.Alignments)
                        {
                            // Names in attachments are compared exactly, and a colon in the search
                            // name switches to the qualified form.
                            string an = name.Contains(":") ? GetAlignmentName(align) : align.Name;
                            if (name == an)
                            {
                                alignment = align;
                                return true;
                            }
                        }
                    }
                }
            }

            return false;
        }

        private static void WriteTimerReport(string msg)
        {
            LogUtility.LogTrace(msg);
        }

        static int _timingIndex = 0;
        /// <summary>
        /// Get all the Alignment names from the Master file and Attachments
        /// </summary>
        /// <returns>Returns a list of alignment names</returns>
        /// <remarks>Get a list of alignment names.</remarks>
        public static List<string> GetAlignmentNames(bool includeEmptyName = false)
        {
            List<string> alignmentNames = new List<string>();
            // The timer's WriteLine handler is added before timing starts and removed after the
            // report, so handlers do not pile up over repeated calls.
            TimerManager.Reset();
            TimerManager.WriteLine += WriteTimerReport;
            TimerManager.Description = string.Format("AlignmentUtility.GetAlignmentNames({0})", _timingIndex);
            TimerManager.StartTiming();
            using (TimerManager.CreateTimer(string.Format("AlignmentUtility.getAlignmentNames({0})", _timingIndex)))
            {
                alignmentNames = getAlignmentNames(includeEmptyName);
            }
            TimerManager.StopTiming();
            TimerManager.Report();
            TimerManager.WriteLine -= WriteTimerReport;
            // The index counts up on each call so that separate runs can be told apart in the
            // trace log.
            _timingIndex++;
            return alignmentNames;
        }

        private static List<string> getAlignmentNames(bool includeEmptyName = false)
        {
            List<string> alignmentNames = new List<string>();
            if (includeEmptyName)
                alignmentNames.Add(string.Empty);

            ConsensusConnectionEdit connection = ConsensusConnectionEdit.GetActive();
            using (TimerManager.CreateTimer("MasterFile"))
            {
                GeometricModel[] models = connection.GetAllGeometricModels();
                foreach (GeometricModel geometry in models)
                {
                    foreach (Alignment alignment in geometry.Alignments)
                    {
                        if (alignmentNames.Contains(alignment.Name))
                            continue;
                        // Only features named Alignment\Baseline or Alignment\Centerline are
                        // listed, and the comparison ignores case.
                        if (alignment.FeatureName.ToLower() == @"alignment\baseline" || alignment.FeatureName.ToLower() == @"alignment\centerline")
                            alignmentNames.Add(alignment.Name);
                    }
                }
            }

            List<DgnAttachment> attachments = DesignModelUtility.GetFilteredDgnAttachmentsFromActiveDgnModel(DgnAttachmentFilter);
            foreach (DgnAttachment attachment in attachments)
            {
                using (TimerManager.CreateTimer(attachment.AttachFileName))
                {
                    using (ConsensusConnection connection2 = new ConsensusConnection(attachment))
                    {
                        GeometricModel[] models = connection2.GetAllGeometricModels();
                        foreach (GeometricModel geometry in models)
                        {
                            foreach (Alignment alignment in geometry.Alignments)
                            {
                                if (alignmentNames.Contains(alignment.Name))
                                    continue;
                                if (alignment.FeatureName.ToLower() == @"alignment\baseline" || alignment.FeatureName.ToLower() == @"alignment\centerline")
                                    alignmentNames.Add(alignment.Name);
                            }
                        }
                    }
                }
            }

            // Sorting puts the empty entry first, when it has been added.
            alignmentNames.Sort();
            return alignmentNames;
        }

        /// <summary>
        /// Do the alignment exist
        /// </summary>
        /// <param name="name">The alignment name</param>
        /// <returns></returns>
        public static bool AlignmentExists(string name)
        {
            // When the cache is on, a bare name must appear exactly as it is stored in
            // AlignmentNames, which holds bare names only; a qualified name is looked up below.
            if (_useCache && !(name?.Contains(":") ?? false))
                return AlignmentNames.Contains(name);

            List<DgnAttachment> attachments = DesignModelUtility.GetFilteredDgnAttachmentsFromActiveDgnModel(DgnAttachmentFilter);
            foreach (DgnModelRef attachment in attachments)
            {
                using (ConsensusConnection connection = new ConsensusConnection(attachment))
                {
                    GeometricModel[] models = connection.GetAllGeometricModels();
                    foreach (GeometricModel geometry in models)
                    {
                        foreach (Alignment alignment in geometry.Alignments)
                        {
                            // Without the cache only attachments are searched, and the name has to
                            // be in the qualified form returned by GetAlignmentName.
                            string an = GetAlignmentName(alignment);
                            if (name == an)
                                return true;
                        }
                    }
                }
            }

            return false;
        }

        public static double ConvertMasterToMeter(double masterValue)
        {
            double masterUnitsToMeters = Bentley.RalmeNo.Formatting.FormatSettingsConstants.GetMasterUnitsToMeters();
            // The alignment geometry is in meters and drawing points are in master units. Example:
            // with a factor of 0.3048, 100 master units is 30.48 m.
            return masterValue * masterUnitsToMeters;
        }

        public static double ConvertMeterToMaster(double meterValue)
        {
            double masterUnitsToMeters = Bentley.RalmeNo.Formatting.FormatSettingsConstants.GetMasterUnitsToMeters();
            return meterValue / masterUnitsToMeters;
        }

        /// <summary>
        /// Gets the station from a DPoint3d, in the alignment file
        /// The tolerance for the station found is precision/10, i.e a precision of 1 is 0.1
        /// </summary>
        /// <param name="alignment"></param>
        /// <param name="point">The 3d point to find the station of</param>
        /// <param name="precision">The precision of the station to stop iterating at</param>
        /// <returns>The station in standard format, 1+00 or -1+99</returns>
        public static string GetStation(Alignment alignment, DPoint3d point, int precision)
        {
            if (alignment == null)
                return string.Empty;

            // The point is converted to meters before projecting, because the linear geometry
            // works in meters.
            DPoint3d p = new DPoint3d(ConvertMasterToMeter(point.X), ConvertMasterToMeter(point.Y), ConvertMasterToMeter(point.Z));
            LinearPoint closestPoint = alignment.LinearGeometry.ProjectPointOnPerpendicular(p, 0.0001);
            return GetStationFromPoint(alignment, closestPoint, precision);
        }

        public static string GetStationFromPoint(Alignment al, LinearPoint point, int precision)
        {
            string station = string.Empty;
            try
            {
                // The extension distance is added so that points before the start or past the end
                // still get a station.
                double distAlongAlignment = point.DistanceOnExtension + point.DistanceAlong;

                Bentley.RalmeNo.GeometryModel.SDK.StationingFormatter formatter = new StationingFormatter(al);
                StationFormatSettings format = StationFormatSettings.GetStationFormatSettingsForModel(Session.Instance.GetActiveDgnModel());
                format.Precision = precision;
                // Uses the active model's station format, with the caller's precision and
                // unit-length stationing.
                format.UseUnitLengthStationing = true;

                // Gets the formatted station text.
                formatter.FormatStation(ref station, distAlongAlignment, format);
            }
            catch (Exception ex)
            {
                LogUtility.LogEx(ex);
            }

            return station;
        }

        /// <summary>
        /// Returns a Dictionary of all station in an alignments, formatted according to the CIF settings.
        /// The station key is the returned string.
        /// The station value is the 3d point on the alignment.
        /// Accuracy is a step of 0.1 meters - Makes this assumption baed upon the units of the alignment, cif requires master units be the same as the alignment meters and use 1/10 for the resolution.
        /// </summary>
        /// <param name="alignment">The alignment object to get the stations of</param>
        /// <returns></returns>
        public static Dictionary<string, LinearPoint> GetAlignmentStations(Alignment alignment)
        {
            Dictionary<string, LinearPoint> linearPositions = new Dictionary<string, LinearPoint>();
            using (new WaitCursor())
            {
                int precision = 0;
                // Points are taken every 0.1 m along the alignment. Labels are rounded to
                // precision 0, so nearby samples share one label.
                double step = 0.1; // since working in meters, we use a tenth as a step
                LinearPointCollection linearPoints = alignment.LinearGeometry.StrokeByStep(step, StrokingByStepMethod.Increment);
                foreach (LinearPoint p in linearPoints)
                {
                    string st = GetStationFromPoint(alignment, p, precision);
                    // Only the first sample for each label is kept, so each label maps to its
                    // lowest point along the alignment.
                    if (!linearPositions.ContainsKey(st))
                        linearPositions.Add(st, p);
                }
            }
            return linearPositions;
        }

        public static string GetStartStation(Alignment alignment)
        {
            // Uses precision 0, so ValidStation compares whole-unit remainders.
            return alignment == null ? string.Empty : GetStationFromPoint(alignment, alignment.LinearGeometry.StartPoint, 0);
        }

        public static string GetEndStation(Alignment alignment)
        {
            return alignment == null ? string.Empty : GetStationFromPoint(alignment, alignment.LinearGeometry.EndPoint, 0);
        }

        public static string GetStartStation(string alignmentName)
        {
            // Returns an empty string when no alignment is found, because
            // GetStartStation(Alignment) returns empty for null.
            Alignment alignment = FindAlignmentByName(alignmentName);
            return GetStartStation(alignment);
        }

        public static string GetEndStation(string alignmentName)
        {
            Alignment alignment = FindAlignmentByName(alignmentName);
            return GetEndStation(alignment);
        }

        /// <summary>
        /// Get the LinearPoint on the alignment from the stating format
        /// </summary>
        /// <param name="alignment">The alignment</param>
        /// <param name="station">The station in the alignment settings format</param>
        /// <returns>The LinearPoint of the station on the alignment</returns>
        public static LinearPoint GetLinearPointFromStation(Alignment alignment, string station)
        {
            StationFormatSettings setting = StationFormatSettings.GetStationFormatSettingsForModel(Session.Instance.GetActiveDgnModel());
            StationingFormatter formatter = new Bentley.RalmeNo.GeometryModel.SDK.StationingFormatter(alignment);
            // The station label is parsed with the active model's station format and gives a
            // distance along the alignment in meters.
            double distanceAlong = formatter.ParseStation(station, setting);

            return alignment.LinearGeometry.GetPointAtDistanceOffset(distanceAlong, 0);
        }

        /// <summary>
        /// Get the coordinates from a station
        /// </summary>
        /// <param name="alignment">The alignment</param>
        /// <param name="station">The station in the alignment settings format</param>
        /// <returns>The coordinates of the station on the alignment in master units</returns>
        public static DPoint3d GetCoordinatesFromStation(Alignment alignment, string station)
        {
            StationFormatSettings setting = StationFormatSettings.GetStationFormatSettingsForModel(Session.Instance.GetActiveDgnModel());
            StationingFormatter formatter = new Bentley.RalmeNo.GeometryModel.SDK.StationingFormatter(alignment);
            double distanceAlong = formatter.ParseStation(station, setting);

            // Takes the point on the alignment itself, with offset 0, and then converts it from
            // meters to master units.
            LinearPoint linearPoint = alignment.LinearGeometry.GetPointAtDistanceOffset(distanceAlong, 0);
            DPoint3d coordinates = new DPoint3d();
            coordinates.X = ConvertMeterToMaster(linearPoint.Coordinates.X);
            coordinates.Y = ConvertMeterToMaster(linearPoint.Coordinates.Y);
            coordinates.Z = ConvertMeterToMaster(linearPoint.Coordinates.Z);

            return coordinates;
        }

        public static double ParseStation(Alignment alignment, string station)
        {
            StationingFormatter formatter = new Bentley.RalmeNo.GeometryModel.SDK.StationingFormatter(alignment);
            StationFormatSettings setting = StationFormatSettings.GetStationFormatSettingsForModel(Session.Instance.GetActiveDgnModel());
            return formatter.ParseStation(station, setting);
        }

        /// <summary>
        /// Is a station withing the limits of the alignment. This checks all values of the station as well, i.e 9+80 and 9+90 are not valid if the alignment starts a 9+85
        /// </summary>
        /// <param name="alignmentName">The name of the alignment</param>
        /// <param name="station">The station to check</param>
        /// <param name="bIsValidFormat">Is the station formatted to discover its hundred and remainder</param>
        /// <returns></returns>
        public static bool ValidStation(string alignmentName, string station, out bool bIsValidFormat)
        {
            // Stays false when the alignment is not found.
            bIsValidFormat = false;
            Alignment alignment = FindAlignmentByName(alignmentName);
            if (null == alignment) return false;
            return ValidStation(alignment, station, out bIsValidFormat);
        }

        /// <summary>
        /// Is a station withing the limits of the alignment. This checks all values of the station as well, i.e 9+80 and 9+90 are not valid if the alignment starts a 9+85
        /// </summary>
        /// <param name="alignment">The alignment in the found in the active model reference</param>
        /// <param name="station">The station to check</param>
        /// <param name="bIsValidFormat">Is the station formatted to discover its hundred and remainder</param>
        /// <returns></returns>
        public static bool ValidStation(Alignment alignment, string station, out bool bIsValidFormat)
        {
            bool bIsValid = false;
            bIsValidFormat = true;
            // Format is reported as valid when there is no alignment, because nothing was parsed.
            if (alignment == null) return bIsValid;

            try
            {
                // Get the minimum and maximum names of the stations
                string minStation = GetStartStation(alignment);
                // Expects "hundred+remainder" labels. Any label without a '+' or with a part that
                // will not parse throws, and the catch sets bIsValidFormat to false.
                double minStationremainder = Convert.ToDouble(minStation.Split('+')[1]);
                int minStationHunthdred = Convert.ToInt32(minStation.Split('+')[0]);
                string maxStation = GetEndStation(alignment);
                double maxStationRemainder = Convert.ToDouble(maxStation.Split('+')[1]);
                int maxStationHunthdred = Convert.ToInt32(maxStation.Split('+')[0]);

                // Get the station being validated
                double stationRemainder = Convert.ToDouble(station.Split('+')[1]);
                int stationHundred = Convert.ToInt32(station.Split('+')[0]);

                // min station is after first station and max station is after the current station.

                if (stationHundred >= minStationHunthdred && stationHundred <= maxStationHunthdred)
                {
                    // Both the same, one 100 1+40 - 1+90
                    if (stationHundred == minStationHunthdred && stationHundred == maxStationHunthdred)
                    {
                        if (stationRemainder >= minStationremainder && stationRemainder <= maxStationRemainder)
                            bIsValid = true;
                        else
                            bIsValid = false;
                    }
                    else if (stationHundred == minStationHunthdred)
                    {
                        if (stationRemainder >= minStationremainder)
                            bIsValid = true;
                    }
                    else if (stationHundred == maxStationHunthdred)
                    {
                        if (stationRemainder <= maxStationRemainder)
                            bIsValid = true;
                    }
                    else
                        bIsValid = true;
                }
            }
            catch (Exception ex)
            {
                // A station that cannot be parsed is reported as not valid and not valid format.
                bIsValidFormat = false;
                LogUtility.LogEx(ex);
            }

            return bIsValid;
        }

        /// <summary>
        /// Gets the alignment of the element wrapping the element to consensuslink
        /// </summary>
        /// <param name="dgnElement">The DgnPlatform Element</param>
        /// <returns>Alignment object</returns>
        public static Alignment GetAlignment(Bentley.Interop.MicroStationDGN.Element dgnElement)
        {
            return GetAlignment(ElementUtility.GetElement(dgnElement));
        }

        /// <summary>
        /// Gets the alignment of the element
        /// </summary>
        /// <param name="element">The DgnPlatform Element</param>
        /// <returns>Alignment object</returns>
        public static Alignment GetAlignment(Element element)
        {
            Alignment alignment = null;
            if (element == null)
                return alignment;

            // Looks only in the active connection and does not search attachments, unlike
            // CreateFromElement.
            ConsensusConnectionEdit connection = ConsensusConnectionEdit.GetActive();
            // When the element has a parent, the alignment is looked up from the parent rather
            // than the element itself.
            alignment = element.ParentElement == null ? Alignment.CreateFromElement(connection, element) : Alignment.CreateFromElement(connection, element.ParentElement);

            return alignment;
        }
    }
}
