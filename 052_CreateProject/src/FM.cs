/*
 * Looks up project data for a financial project number. The number is split into five fields, sent
 * as a small JSON object to a web service whose address, verb and content type come from project
 * resources, and the JSON reply is mapped onto FMProjectProperties, Data and Location with
 * Newtonsoft.Json. GetFMDataByFinancialProjectNumber returns the mapped object, and
 * WriteFMDataToJsonFile also saves it to a file. GetFMDataFromJsonFile reads such a file back, so
 * the last two can be paired to keep a lookup for later use. No state is shared between calls;
 * each request is built from scratch.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;
using Newtonsoft.Json;
using System.Windows.Forms;

namespace CreateProject
{
    //********* CLASS FOR DESERIALIZING FM JSON INFO *********
    public class FMProjectProperties
    {
        /// <summary>
        /// The reply nests the whole record under a top-level "d" member, so this one property
        /// holds everything else.
        /// </summary>
        [JsonProperty("d")]
        public Data Data { get; set; }

    }

    //********* CLASS FOR DESERIALIZING FM JSON INFO *********
    public class Data
    {
        [JsonProperty("__type")]
        public string Type { get; set; }

        [JsonProperty("Item")]
        public string Item { get; set; }

        [JsonProperty("ItemSegment")]
        public string ItemSegment { get; set; }

        [JsonProperty("PhaseGroup")]
        public string PhaseGroup { get; set; }

        [JsonProperty("PhaseType")]
        public string PhaseType { get; set; }

        [JsonProperty("FinancialProjectSequence")]
        public string FinancialProjectSequence { get; set; }

        [JsonProperty("Description")]
        public string Description { get; set; }

        [JsonProperty("WorkMix")]
        public string WorkMix { get; set; }

        [JsonProperty("GeoDistrict")]
        public string GeoDistrict { get; set; }

        [JsonProperty("Contracts")]
        public List<string> Contracts { get; set; }

        [JsonProperty("FederalAidNumber")]
        public string FederalAidNumber { get; set; }

        [JsonProperty("Locations")]
        public List<Location> Locations { get; set; }

        [JsonProperty("Bridges")]
        public List<string> Bridges { get; set; }

    }

    //********* CLASS FOR DESERIALIZING FM JSON INFO *********
    public class Location
    {

        [JsonProperty("County")]
        public string County { get; set; }

        [JsonProperty("SectionId")]
        public string SectionId { get; set; }

        [JsonProperty("SubsectionId")]
        public string SubsectionId { get; set; }

        [JsonProperty("SectionDescription")]
        public string SectionDescription { get; set; }

        /// <summary>
        /// Mileposts are read as numbers, while every other field here is text.
        /// </summary>
        [JsonProperty("BeginningMilepost")]
        public double BeginningMilepost { get; set; }

        [JsonProperty("EndingMilepost")]
        public double EndingMilepost { get; set; }

        [JsonProperty("RoadwayId")]
        public string RoadwayId { get; set; }

        [JsonProperty("BridgeNumber")]
        public string BridgeNumber { get; set; }

        [JsonProperty("LocationType")]
        public string LocationType { get; set; }

        [JsonProperty("LocationDistrict")]
        public string LocationDistrict { get; set; }
    }

    public class FM
    {
        /// <summary>
        /// Get FM Project properties (deserialize) from FM json text file.
        /// </summary>
        /// <param name="filePath"></param>
        /// <returns></returns>
        public static FMProjectProperties GetFMDataFromJsonFile(String filePath)
        {
            // This starting object is replaced by the deserialized one; a file whose text is just
            // "null" yields null instead.
            FMProjectProperties result = new FMProjectProperties();

            using (StreamReader r = new StreamReader(filePath))
            {
                string json = r.ReadToEnd();

                //deserialize
                result = JsonConvert.DeserializeObject<FMProjectProperties>(json);
            }

            return result;
        }

        /// <summary>
        /// Get json data from FM web Service.  Deserialize and write to json text file.
        /// </summary>
        /// <param name="financialProjectNumber"></param>
        /// <returns></returns>
        public static bool WriteFMDataToJsonFile(String financialProjectNumber, string outputFilePath)
        {
            // Create json string
            String json = CreateJsonString(financialProjectNumber);
            // This empty object is what gets written if the response has no stream to read.
            FMProjectProperties fmPropsResult = new FMProjectProperties();

            // Rest API to FM Web Service
            UTF8Encoding encoding = new UTF8Encoding();
            byte[] data = encoding.GetBytes(json);
            // Despite its name, this variable holds the service address taken from resources.
            String microstationProjectPath = Properties.Resources.ServiceLocation;
            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(microstationProjectPath);
            request.Method = Properties.Resources.ServiceVerb;
            // DefaultCredentials sends the credentials of the user running the process with the
            // request.
            request.Credentials = CredentialCache.DefaultCredentials;
            // ContentLength is the byte count of the UTF-8 body, not its character count, and it
            // has to be set before GetRequestStream opens the body.
            request.ContentLength = data.Length;
            request.ContentType = Properties.Resources.ServiceContentType;

            using (Stream stream = request.GetRequestStream())
            {
                stream.Write(data, 0, data.Length);
            }

            // GetResponse throws WebException for an HTTP error status, so a failed lookup ends in
            // an exception rather than a false return.
            using (HttpWebResponse response = (HttpWebResponse)request.GetResponse())
            {
                var resultPage = response.GetResponseStream();

                if (resultPage != null)
                {
                    using (StreamReader sr = new StreamReader(resultPage, System.Text.Encoding.UTF8))
                    {
                        String fmJsonString = sr.ReadToEnd();

                        //deserialize
                        fmPropsResult = JsonConvert.DeserializeObject<FMProjectProperties>(fmJsonString);
                    }

                    using (StreamWriter file = File.CreateText(outputFilePath))
                    {
                        // The serializer honours the JsonProperty names, so the file keeps "d",
                        // "__type" and the other reply names, and GetFMDataFromJsonFile can read
                        // it back unchanged.
                        JsonSerializer serializer = new JsonSerializer();
                        //serialize object directly into file stream
                        serializer.Serialize(file, fmPropsResult);
                    }
                }
            }

            // The method returns true whenever no exception was thrown, including when nothing was
            // written because the response stream was null.
            return true;
        }

        /// <summary>
        /// Get json data from FM web Service, deserialize and return it.
        /// </summary>
        /// <param name="financialProjectNumber"></param>
        /// <returns></returns>
        public static FMProjectProperties GetFMDataByFinancialProjectNumber(String financialProjectNumber)
        {
            // Create json string
            String json = CreateJsonString(financialProjectNumber);
            // If the response stream is null, the caller gets this empty object, with Data left
            // null, rather than null itself.
            FMProjectProperties fmPropsResult = new FMProjectProperties();

            // Rest API to FM Web Service
            UTF8Encoding encoding = new UTF8Encoding();
            byte[] data = encoding.GetBytes(json);
            String microstationProjectPath = CreateProject.Properties.Resources.ServiceLocation;
            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(microstationProjectPath);
            request.Method = CreateProject.Properties.Resources.ServiceVerb;
            request.Credentials = CredentialCache.DefaultCredentials;
            request.ContentLength = data.Length;
            request.ContentType = CreateProject.Properties.Resources.ServiceContentType;

            using (Stream stream = request.GetRequestStream())
            {
                stream.Write(data, 0, data.Length);
            }

            using (HttpWebResponse response = (HttpWebResponse)request.GetResponse())
            {
                var resultPage = response.GetResponseStream();

                if (resultPage != null)
                {
                    using (StreamReader sr = new StreamReader(resultPage, System.Text.Encoding.UTF8))
                    {
                        String fmJsonString = sr.ReadToEnd();

                        //deserialize
                        fmPropsResult = JsonConvert.DeserializeObject<FMProjectProperties>(fmJsonString);
                    }
                }
            }

            return fmPropsResult;
        }

        #region Private methods
        /// <summary>
        /// The number must have at least 11 characters: positions 0–5 give the item, 6 the segment,
        /// 7 the group, 8 the type and 9–10 the sequence. A shorter string throws
        /// ArgumentOutOfRangeException, and characters after the eleventh are ignored.
        /// </summary>
        private static string CreateJsonString(string folderName)
        {
            String item = folderName.Substring(0, 6);
            String seg = folderName.Substring(6, 1);
            String group = folderName.Substring(7, 1);
            String type = folderName.Substring(8, 1);
            String seq = folderName.Substring(9, 2);

            // For "12345678901", this builds "item": "123456", "segment": "7", "group": "8",
            // "type": "9", "seq": "01".
            String projectJson = "\"item\": \"" + item + "\", \"segment\": \"" + seg + "\", \"group\": \"" + group + "\", " +
                "\"type\": \"" + type + "\", \"seq\": \"" + seq + "\"";

            // The braces are added afterwards to wrap the pairs into the JSON object that is sent
            // as the request body.
            projectJson = projectJson.Insert(0, "{");
            projectJson = projectJson.Insert(projectJson.Length, "}");
            return projectJson;
        }
        #endregion
    }
}
