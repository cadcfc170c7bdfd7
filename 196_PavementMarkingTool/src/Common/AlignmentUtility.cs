/*
 * Static helpers for Civil 3D alignments in the active drawing. Each lookup opens a transaction on
 * the active database, walks the civil alignment ids and reads each name, keeping only the first
 * of any repeated name. An optional name cache, AlignmentNames, is filled or cleared through
 * UseCache and kept sorted by AddAlignmentName. Station strings in "major+minor" form are parsed
 * into distances for validation and differences. PromptUserForAlignment locks the document, asks
 * the user to pick an entity and returns the alignment through ref parameters.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using acApp = Autodesk.AutoCAD.ApplicationServices.Core.Application;
using aecGRX = Autodesk.Civil.DatabaseServices;
using Autodesk.AutoCAD.ApplicationServices;
using System.Windows.Controls;

namespace Common
{
    public static class AlignmentUtility
    {
        /// <summary>
        /// Set only through UseCache.
        /// </summary>
        private static bool _useCache = false;
        /// <summary>
        /// LoadAlignmentNames replaces this list with a new instance, so a caller holding the old
        /// reference keeps an emptied list rather than the refreshed names.
        /// </summary>
        static public List<string> AlignmentNames { get; private set; } = new List<string>();

        /// <summary>
        /// True reloads the cache from the drawing, with an empty name at index 0; false empties
        /// it.
        /// </summary>
        static public void UseCache(bool value)
        {
            _useCache = value;
            if (_useCache)
                LoadAlignmentNames();
            else
                AlignmentNames.Clear();
        }

        static public Autodesk.AutoCAD.ApplicationServices.Document Document
        {
            get
            {
                //get the current document
                return Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            }
        }

        /// <summary>
        /// Resolved on every call, so each lookup follows whichever drawing is active at that
        /// moment.
        /// </summary>
        static public Database Database
        {
            get
            {
                //get the current document
                Document doc = Document;

                return doc.Database;
            }
        }

        /// <summary>
        /// The part before '+' counts as hundreds. For example, "12+34.5" gives 12 * 100 + 34.5 =
        /// 1234.5. Text without exactly one '+' gives 0.0, and a part that fails to parse counts as
        /// 0 because TryParse sets its out value to 0.
        /// </summary>
        static private double ConvertStationToDistance(string station)
        {
            string[] separate = station.Split('+');
            if (separate.Length != 2)
                return 0.0;

            double major;
            double.TryParse(separate[0], out major);

            double minor;
            double.TryParse(separate[1], out minor);

            return (major * 100.0) + minor;
        }

        static public double DistanceBetweenStations(string fromStation, string toStation)
        {
            // The absolute value makes argument order irrelevant: "10+00" and "12+50" give |1000 -
            // 1250| = 250.
            return Math.Abs(ConvertStationToDistance(fromStation) - ConvertStationToDistance(toStation));
        }

        static public void LoadAlignmentNames()
        {
            // Clearing first also empties the old list instance before it is replaced.
            AlignmentNames.Clear();
            AlignmentNames = Common.AlignmentUtility.GetAlignmentNames(true);
        }

        /// <summary>
        /// Null, empty and already present names are ignored. Sorting after each add keeps the list
        /// ordered, and a leading empty entry stays first.
        /// </summary>
        static public void AddAlignmentName(string name)
        {
            if (String.IsNullOrEmpty(name))
                return;
            if (AlignmentNames.Contains(name))
                return;

            AlignmentNames.Add(name);
            AlignmentNames.Sort();
        }

        /// <summary>
        /// An alignment counts as valid only when it is present and has a non-empty name.
        /// </summary>
        private static bool IsValidAlignment(aecGRX.Alignment alignment)
        {
            if (alignment == null)
                return false;
            if (string.IsNullOrEmpty(alignment.Name))
                return false;
            return true;
        }

        /// <summary>
        /// Returns the alignments keyed and sorted by name. When includeEmptyName is set, an empty
        /// key mapped to null comes first.
        /// </summary>
        static public SortedDictionary<string, aecGRX.Alignment> GetAlignments(bool includeEmptyName = false)
        {
            SortedDictionary<string, aecGRX.Alignment> dictionary = new SortedDictionary<string, aecGRX.Alignment>();
            if (includeEmptyName)
                dictionary.Add("", null);
            using (new WaitCursor(false, false))
            {
                using (Transaction tr = Database.TransactionManager.StartTransaction())
                {
                    ObjectIdCollection alignmentIds = aecGRX.LandDatabaseExtension.GetCivilAlignmentIds(Database);
                    foreach (ObjectId item in alignmentIds)
                    {
                        var alignment = tr.GetObject(item, OpenMode.ForRead) as aecGRX.Alignment;
                        // A repeated name is skipped because SortedDictionary.Add throws on a
                        // duplicate key, so the first alignment met under a name wins.
                        if (dictionary.Keys.Contains(alignment.Name))
                        { }
                        else
                            dictionary.Add(alignment.Name, alignment);
                    }
                }
            }
            return dictionary;
        }

        /// <summary>
        /// Matches items by exact, case-sensitive ToString text. When nothing matches, FindIndex
        /// gives -1, which clears the selection. An empty combo box is left untouched.
        /// </summary>
        static public void SetAlignmentComboboxSelection(System.Windows.Controls.ComboBox cb, string name)
        {
            if (cb.Items.Count == 0)
                return;
            var cbstrings = new List<string>();
            foreach (var item in cb.Items)
                cbstrings.Add(item.ToString());

            cb.SelectedIndex = cbstrings.FindIndex(x => x.Equals(name));
        }

        /// <summary>
        /// Fills the combo box with a blank first item, then distinct names in database order,
        /// unsorted.
        /// </summary>
        static public void SetAlignmentNames(System.Windows.Controls.ComboBox cb)
        {
            cb.Items.Clear();
            cb.Items.Add("");
            using (Transaction tr = Database.TransactionManager.StartTransaction())
            {
                ObjectIdCollection alignmentIds = aecGRX.LandDatabaseExtension.GetCivilAlignmentIds(Database);
                foreach (ObjectId item in alignmentIds)
                {
                    var alignment = tr.GetObject(item, OpenMode.ForRead) as aecGRX.Alignment;
                    if (cb.Items.Contains(alignment.Name))
                    { }
                    else
                        cb.Items.Add(alignment.Name);
                }
            }
        }

        /// <summary>
        /// Result is reset to null first. An empty name returns true with a null result, meaning no
        /// alignment. Otherwise the first alignment with an exactly equal name is returned with
        /// true, and false means no alignment matched.
        /// </summary>
        static public bool SetCurrentAlignmentFromName(string name, ref aecGRX.Alignment result)
        {
            result = null;
            if (string.IsNullOrEmpty(name))
                return true;
            using (Transaction tr = Database.TransactionManager.StartTransaction())
            {
                ObjectIdCollection alignmentIds = aecGRX.LandDatabaseExtension.GetCivilAlignmentIds(Database);
                foreach (ObjectId item in alignmentIds)
                {
                    var alignment = tr.GetObject(item, OpenMode.ForRead) as aecGRX.Alignment;
                    if (alignment.Name == name)
                    {
                        result = alignment;
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Names come back in database order, unsorted, with repeats dropped and an optional
        /// leading empty string.
        /// </summary>
        static public List<string> GetAlignmentNames(bool includeEmptyName=false)
        {
            List<string> list = new List<string>();
            if (includeEmptyName)
                list.Add(string.Empty);
            using (Transaction tr = Database.TransactionManager.StartTransaction())
            {
                ObjectIdCollection alignmentIds = aecGRX.LandDatabaseExtension.GetCivilAlignmentIds(Database);
                foreach (ObjectId item in alignmentIds)
                {
                    var alignment = tr.GetObject(item, OpenMode.ForRead) as aecGRX.Alignment;
                    if (list.Contains(alignment.Name))
                    { }
                    else
                        list.Add(alignment.Name);
                }
            }
            return list;
        }

        /// <summary>
        /// Rescans the drawing on each call instead of reading the AlignmentNames cache, and the
        /// comparison is case-sensitive.
        /// </summary>
        static public bool AlignmentExists(string name)
        {
            List<string> names = AlignmentUtility.GetAlignmentNames();
            return (names.Contains(name));
        }

        /// <summary>
        /// The station text is formatted with station equations applied to the starting station.
        /// </summary>
        static public string GetStartStation(aecGRX.Alignment alignment)
        {
            return alignment.GetStationStringWithEquations(alignment.StartingStation);
        }

        static public string GetEndStation(aecGRX.Alignment alignment)
        {
            return alignment.GetStationStringWithEquations(alignment.EndingStation);
        }


        /// <summary>
        /// Checks format only: there must be exactly one '+', with both sides parsing as numbers.
        /// "12+34.5" passes, while "1234" and "1+2+3" fail.
        /// </summary>
        static public bool ValidStation(string station)
        {
            if (string.IsNullOrEmpty(station))
                return false;
            string[] separate = station.Split('+');
            if (separate.Length != 2)
                return false;
            double major;
            if (!double.TryParse(separate[0], out major))
                return false;
            double minor;
            if (!double.TryParse(separate[1], out minor))
                return false;
            return true;
        }

        /// <summary>
        /// The out flag always ends equal to the return value: false for a bad format and false for
        /// an out-of-range station. The range test compares the parsed distance with the raw
        /// StartingStation and EndingStation, so with a start of 0 and an end of 1500, "12+34.5"
        /// (1234.5) is accepted.
        /// </summary>
        static public bool ValidStation(aecGRX.Alignment alignment, string station, out bool bIsValidFormat)
        {

            if (!ValidStation(station))
            {
                bIsValidFormat = false;
                return bIsValidFormat;
            }

            double min = alignment.StartingStation;
            double max = alignment.EndingStation;
            double measure = ConvertStationToDistance(station);

            // Both bounds are inclusive.
            bIsValidFormat = (measure >= min) && (measure <= max);
            return bIsValidFormat;
        }
        /// <summary>
        /// Results come back through ref parameters. On an early return, entMessage may already be
        /// set while the alignment is not.
        /// </summary>
        static public void PromptUserForAlignment(ref Autodesk.AutoCAD.DatabaseServices.Curve curve, ref aecGRX.Alignment selAlignment,
                ref string entMessage)
        {
            try
            {
                Document doc = Active.Document;

                //Perform the selection and turn back on document lock.
                using (DocumentLock docLock = doc.LockDocument())
                {
                    using (Transaction trans = Active.Document.TransactionManager.StartTransaction())
                    {
                        var entityMessage = "Select an alignment";

                        var selectedEntity = PromptForEntityEndingEventHandler.GetEntity(doc, trans, entityMessage);
                        if (selectedEntity == null)
                        {
                            Active.InfoMessage("No entity selected, or selected entity could not be processed.");
                            return;
                        }
                        entMessage = selectedEntity.Message;

                        // A null object stays null and is reported below. An object that is not a
                        // Curve makes the cast throw, and the catch block reports it.
                        curve = (Autodesk.AutoCAD.DatabaseServices.Curve)selectedEntity.SelectedObject;
                        if (curve == null)
                        {
                            Active.InfoMessage("Selected entity could not be converted to curve.");
                            return;
                        }

                        Active.InfoMessage("Curve Type = " + curve.GetType().ToString());

                        // The type is recognised by its full type name, compared in lower case.
                        if (curve.GetType().ToString().ToLower().Contains(".alignment"))
                            selAlignment = (aecGRX.Alignment)curve;
                        else
                        {
                            Active.InfoMessage("Selected entity was not an alignment.");
                            return;
                        }

                        Active.InfoMessage("Selected " + entMessage);
                        // The transaction is committed only on this success path, and the early
                        // returns dispose it without committing.
                        curve.Highlight();

                        //Commit transaction.
                        trans.Commit();
                    }
                }
            }
            catch (System.Exception ex)
            {
                // Every exception, including a failed cast, is shown to the user and then logged.
                Active.InfoMessage($"Could not select a reference entity.  - {ex.Message}");
                LogUtility.LogEx(ex);
            }
        }
    }

}
