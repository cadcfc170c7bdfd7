/*
 * Records and produces validation errors for borehole location data. Each DataErrors instance ties
 * one message to a borehole by its ID and its position in the input list.
 * ValidateBoreholeLocationData walks the parsed boreholes and appends errors to a list the caller
 * supplies. That list must exist before the call, and any entries already in it are kept.
 */
using PELTELIN.CADD.Common.Xml;
using System;
using System.Collections.Generic;

namespace ORDGeotechnicalTools
{
    public class DataErrors
    {
        public int BoreHoleEntry { get; set; }
        public string Borehole { get; set; }
        public string Error { get; set; }
        internal static void ValidateBoreholeLocationData(BoreholeApplicationData boreholeApplicationData, List<DataErrors> locationErrors)
        {
            int boreholeEntryNumber = 0;
            foreach (BoreHole boreHole in boreholeApplicationData.boreHolesXMLData.BoreHoles)
            {
                // The counter is incremented before any check, so the first borehole is entry 1.
                // Boreholes that pass still advance the count, which keeps the number equal to the
                // borehole's position in the XML list.
                boreholeEntryNumber++;
                bool hasCompleteAlignStationInfo = false;
                bool hasCompleteNorthingEastingData = false;
                bool hasCompleteLatitudeLongitudeInfo = false;
                // Null, empty or whitespace-only values count as missing. Alignment, station and
                // offset must all be present for this route to be complete.
                if (!String.IsNullOrWhiteSpace(boreHole.Alignment) &&
                    !String.IsNullOrWhiteSpace(boreHole.Station) &&
                    !String.IsNullOrWhiteSpace(boreHole.Offset))
                {
                    hasCompleteAlignStationInfo = true;
                }
                if (!String.IsNullOrWhiteSpace(boreHole.Location.Northing) &&
                    !String.IsNullOrWhiteSpace(boreHole.Location.Easting))
                {
                    hasCompleteNorthingEastingData = true;
                }
                if (!String.IsNullOrWhiteSpace(boreHole.Location.Latitude) &&
                    !String.IsNullOrWhiteSpace(boreHole.Location.Longitude))
                {
                    hasCompleteLatitudeLongitudeInfo = true;
                }
                // A borehole passes if any one of the three location groups is complete, so errors
                // are written only when all three are incomplete. In that case one error is added
                // for each group, three in all.
                if (!hasCompleteAlignStationInfo && !hasCompleteNorthingEastingData && !hasCompleteLatitudeLongitudeInfo)
                {
                    if (!hasCompleteLatitudeLongitudeInfo)
                    {
                        DataErrors dataError = new DataErrors();
                        dataError.BoreHoleEntry = boreholeEntryNumber;
                        dataError.Borehole = boreHole.BoreholeId;
                        dataError.Error = "No latitude/longitude data provided";
                        locationErrors.Add(dataError);
                    }
                    if (!hasCompleteNorthingEastingData)
                    {
                        DataErrors dataError = new DataErrors();
                        dataError.BoreHoleEntry = boreholeEntryNumber;
                        dataError.Borehole = boreHole.BoreholeId;
                        dataError.Error = "No northing/easting data provided";
                        locationErrors.Add(dataError);
                    }
                    if (!hasCompleteAlignStationInfo)
                    {
                        DataErrors dataError = new DataErrors();
                        dataError.BoreHoleEntry = boreholeEntryNumber;
                        dataError.Borehole = boreHole.BoreholeId;
                        // The message covers alignment, station and offset in that order. It
                        // writes 'Not provided' for each missing value and the given value
                        // otherwise. For example, a borehole with only an alignment lists that
                        // alignment, then two 'Not provided' parts.
                        dataError.Error = "Incomplete Alignment/Station/Offset data: ";
                        if (String.IsNullOrWhiteSpace(boreHole.Alignment))
                        {
                            dataError.Error += "Alignment: Not provided ";
                        }
                        else
                        {
                            dataError.Error += "Alignment: " + boreHole.Alignment;
                        }
                        if (String.IsNullOrWhiteSpace(boreHole.Station))
                        {
                            dataError.Error += "Station: Not provided ";
                        }
                        else
                        {
                            dataError.Error += "Station: " + boreHole.Station;
                        }
                        if (String.IsNullOrWhiteSpace(boreHole.Offset))
                        {
                            dataError.Error += "Offset: Not provided ";
                        }
                        else
                        {
                            dataError.Error += "Offset: " + boreHole.Offset;
                        }
                        locationErrors.Add(dataError);
                    }
                }
            }
        }
    }
}
