/*
 * Civil 3D alignment helpers that read the active drawing: they list, look up and test alignments
 * by name, fill WPF combo boxes with alignment names, and turn station text such as "123+45.67"
 * into distances. Every database lookup opens its own transaction on the active document's
 * database at the time of the call. Name lists keep the first alignment seen for each name and put
 * an empty entry first when asked, so a blank choice can stand for "no alignment". A static name
 * list can be loaded once and extended, and interactive selection of an alignment reports its
 * progress and errors to the user and the log.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;

using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using AcAp = Autodesk.AutoCAD.ApplicationServices.Application;
using AcDb = Autodesk.AutoCAD.DatabaseServices;

using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;
using System.Windows.Controls;

namespace Common
{
    public static class AlignmentUtility
    {
        /// <summary>
        /// Cached names; LoadAlignmentNames replaces this list object, so references taken before a
        /// reload keep pointing at the emptied old list.
        /// </summary>
        public static List<string> AlignmentNames { get; private set; } = new List<string>();

        /// <summary>
        /// True reloads the cache from the active drawing, and false empties it.
        /// </summary>
        public static void UseCache( bool value )
        {
            _useCache = value;

            if ( _useCache )
                LoadAlignmentNames();
            else
                AlignmentNames.Clear();
        }

        private static bool _useCache = false;

        /// <summary>
        /// Resolved on each access, so every method below works on whichever drawing is active when
        /// it is called.
        /// </summary>
        public static Document Document => AcAp.DocumentManager.MdiActiveDocument;

        public static Database Database => Document.Database;

        /// <summary>
        /// Convert station in the form 123+45.67 
        /// to 12345.67
        /// </summary>
        /// <param name="station"></param>
        /// <returns></returns>
        private static double ConvertStationToDistance( string station )
        {
            // Text with no '+' or more than one '+' gives 0.0, and a side that fails to parse
            // counts as 0, so "abc+10" gives 10.
            if ( station.Split( '+' ) is string[] parts && parts.Length == 2 )
            {
                double.TryParse( parts[ 0 ], out double front );
                double.TryParse( parts[ 1 ], out double back );
                return ( front * 100 ) + back;
            }
            return 0.0;
        }

        public static double DistanceBetweenStations( string fromStation, string toStation )
        {
            // Order of arguments does not matter: "3+50" and "1+00" give 350 and 100, so the
            // result is 250 either way.
            return ( Math.Abs( ConvertStationToDistance( fromStation ) - ConvertStationToDistance( toStation ) ) );
        }

        public static void LoadAlignmentNames()
        {
            AlignmentNames.Clear();
            // The new list starts with an empty entry, which stays first after later sorts in
            // AddAlignmentName.
            AlignmentNames = GetAlignmentNames( true );
        }

        /// <summary>
        /// Keeps the cache free of duplicates and sorted, and ignores null or empty names.
        /// </summary>
        public static void AddAlignmentName( string name )
        {
            if ( string.IsNullOrEmpty( name ) )
                return;

            if ( AlignmentNames.Contains( name ) )
                return;

            AlignmentNames.Add( name );

            AlignmentNames.Sort();
        }

        private static bool IsValidAlignment( Alignment alignment )
        {
            if ( alignment == null )
                return false;

            if ( string.IsNullOrEmpty( alignment.Name ) )
                return false;

            return true;
        }

        /// <summary>
        /// Sets alignment to the alignment the id names, or to null when the id is no alignment.
        /// </summary>
        public static void GetAlignment( ObjectId id, ref Alignment alignment )
        {
            // Uses the id's own database rather than the active one; the transaction is disposed
            // without Commit before the caller receives the object.
            using ( var tr = id.Database.TransactionManager.StartTransaction() )
            {
                alignment = tr.GetObject( id, OpenMode.ForRead ) as Alignment;
            }
        }

        /// <summary>
        /// Returns alignments.  Caller should open the alignment.
        /// </summary>
        /// <param name="includeEmptyName"></param>
        /// <returns></returns>
        public static SortedDictionary<string, Alignment> GetAlignments( bool includeEmptyName = false )
        {
            // Keys are sorted by the default string comparer, so the optional empty key comes
            // first.
            var result = new SortedDictionary<string, Alignment>();
            if ( includeEmptyName )
            {
                result.Add( "", null );
            }

            using ( new WaitCursor( false, false ) )
            {
                using ( var tr = Database.TransactionManager.StartTransaction() )
                {
                    foreach ( ObjectId id in Database.GetCivilAlignmentIds() )
                    {
                        var alignment = tr.GetObject( id, OpenMode.ForRead ) as Alignment;

                        // When two alignments share a name, only the first one found is kept.
                        if ( !result.Keys.Contains( alignment.Name ) )
                            result.Add( alignment.Name, alignment );
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// An item matches only when its ToString equals the name exactly; when nothing matches,
        /// FindIndex returns -1, which clears the selection.
        /// </summary>
        public static void SetAlignmentComboboxSelection( ComboBox cb, string name )
        {
            if ( cb.Items.Count == 0 )
                return;

            var names = new List<string>();
            foreach ( var item in cb.Items )
            {
                names.Add( item.ToString() );
            }
            cb.SelectedIndex = names.FindIndex( x => x.Equals( name ) );
        }

        /// <summary>
        /// Items are rebuilt in database order after a leading blank item, without sorting,
        /// skipping repeated names.
        /// </summary>
        public static void SetAlignmentNames( ComboBox cb )
        {
            cb.Items.Clear();
            cb.Items.Add( "" );
            using ( var tr = Database.TransactionManager.StartTransaction() )
            {
                foreach ( ObjectId id in Database.GetCivilAlignmentIds() )
                {
                    var alignment = tr.GetObject( id, OpenMode.ForRead ) as Alignment;
                    if ( !cb.Items.Contains( alignment.Name ) )
                    {
                        cb.Items.Add( alignment.Name );
                    }
                }
            }
        }

        /// <summary>
        /// Returns true with a null result for an empty name, true with the alignment when a name
        /// matches, and false when no alignment has that name.
        /// </summary>
        public static bool SetCurrentAlignmentFromName( string name, ref Alignment result )
        {
            result = null;
            if ( string.IsNullOrEmpty( name ) )
                return true;

            using ( var   tr = Database.TransactionManager.StartTransaction() )
            {
                foreach ( ObjectId id in Database.GetCivilAlignmentIds() )
                {
                    var alignment = tr.GetObject( id, OpenMode.ForRead ) as Alignment;
                    if ( alignment.Name == name )
                    {
                        result = alignment;
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Names come back in database order, not sorted, with duplicates dropped.
        /// </summary>
        public static List<string> GetAlignmentNames( bool includeEmptyName = false )
        {
            var result = new List<string>();
            if ( includeEmptyName )
            {
                result.Add( string.Empty );
            }
            using ( var tr = Database.TransactionManager.StartTransaction() )
            {
                foreach ( ObjectId id in Database.GetCivilAlignmentIds() )
                {
                    var alignment = tr.GetObject( id, OpenMode.ForRead ) as Alignment;
                    if ( !result.Contains( alignment.Name ) )
                    {
                        result.Add( alignment.Name );
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Queries the drawing each time instead of the cached list, and the empty entry is not
        /// included.
        /// </summary>
        public static bool AlignmentExists( string name )
        {
            return GetAlignmentNames().Contains( name );
        }

        public static string GetStartStation( Alignment alignment )
        {
            // The station text includes any station equations defined on the alignment.
            return alignment.GetStationStringWithEquations( alignment.StartingStation );
        }

        public static string GetEndStation( Alignment alignment )
        {
            return alignment.GetStationStringWithEquations( alignment.EndingStation );
        }

        /// <summary>
        /// Needs exactly one '+' with a number on each side: "1+00" passes, while "100" and "1+2+3"
        /// fail.
        /// </summary>
        public static bool ValidStation( string station )
        {
            if ( string.IsNullOrEmpty( station ) )
                return false;

            if ( station.Split( '+' ) is string[] parts && parts.Length == 2 )
            {
                if ( !double.TryParse( parts[ 0 ], out double front ) )
                    return false;

                if ( !double.TryParse( parts[ 1 ], out double back ) )
                    return false;

                return true;
            }

            return false;
        }

        /// <summary>
        /// The out value always equals the return value; both are false for bad format and
        /// otherwise show whether the converted distance lies within the start and end stations.
        /// </summary>
        public static bool ValidStation( Alignment alignment, string station, out bool bIsValidFormat )
        {
            if ( !ValidStation( station ) )
            {
                bIsValidFormat = false;
                return bIsValidFormat;
            }

            var start = alignment.StartingStation;
            var end = alignment.EndingStation;

            double dist = ConvertStationToDistance( station );

            // For an alignment running from 0 to 1500, "12+50" converts to 1250 and passes, while
            // "16+00" converts to 1600 and fails; the bounds are inclusive.
            bIsValidFormat = dist >= start && dist <= end;

            return bIsValidFormat;
        }

        /// <summary>
        /// The ref arguments are filled step by step, so an early return can leave entMessage and
        /// curve set while selAlignment is unchanged.
        /// </summary>
        public static void PromptUserForAlignment( ref AcDb.Curve curve, ref Alignment selAlignment, ref string entMessage )
        {
            try
            {
                // Get the current document and database
                Document acDoc = Active.Document;

                // Start a transaction
                using ( acDoc.LockDocument() )
                using ( var tr = Active.Document.TransactionManager.StartTransaction() )
                {
                    // Request for objects to be selected in the drawing area
                    string promptMessage = "Select an alignment";
                    var selEnt = PromptForEntityEndingEventHandler.GetEntity( acDoc, tr, promptMessage );
                    if ( selEnt == null )
                    {
                        Active.InfoMessage( "No entity selected, or selected entity could not be processed." );
                        return;
                    }

                    entMessage = selEnt.Message;

                    curve = selEnt.SelectedObject as AcDb.Curve;
                    if ( curve == null )
                    {
                        Active.InfoMessage( "Selected entity could not be converted to curve." );
                        return;
                    }

                    string dbgobj = curve.GetType().ToString();
                    Active.InfoMessage( $"Curve Type = {dbgobj}" );

                    string objectType = dbgobj.ToLower();
                    // Tests the lowercased full type name, for example one ending in ".Alignment",
                    // rather than testing the object's type directly.
                    if ( objectType.Contains( ".alignment" ) )
                    {
                        selAlignment = curve as Alignment;
                    }
                    else
                    {
                        Active.InfoMessage( "Selected entity was not an alignment." );
                        return;
                    }

                    Active.InfoMessage( "Selected " + entMessage );

                    // Commit runs only on this success path; each earlier return disposes the
                    // transaction without committing.
                    curve.Highlight();

                    tr.Commit();
                } // lock end scope
            }
            catch ( System.Exception ex )
            {
                // LogUtility.LogEx records the message and stack trace of the exception and of
                // each inner exception, but only after LogUtility.Initialize has run.
                Active.InfoMessage( $"Could not select a reference entity.  - {ex.Message}" );
                LogUtility.LogEx( ex );
            }
        }
    }
}
