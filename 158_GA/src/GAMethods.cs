/*
 * Builds form-encoded analytics hits and decides from the registry whether analytics are enabled.
 * hashUserID turns the Windows user name into a salted SHA-256 hex string, and getHTTPvalue uses
 * it as the client id in the hit's fields. sendAnalyticsCheck shares no state with the other two
 * methods and defaults to enabled.
 */
using Microsoft.Win32;
using Microsoft.CSharp.RuntimeBinder;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Web;
using System.Net.Http;
using System.Security.Cryptography;

namespace GA
{
    public class GAMethods
    {
        /// <summary>
        /// Yields 64 lowercase hex characters (32 hash bytes, two digits each via "x2"); any
        /// exception returns null instead.
        /// </summary>
        public static string hashUserID()
        {
            try
            {
                string unhashedUserID = Environment.UserName;
                string salt = "SALT_PLACEHOLDER";
                SHA256Managed sha256Hasher = new SHA256Managed();
                var builder = new StringBuilder();
                // The salt is appended to the user name before UTF-8 encoding, and the offset and
                // count span the whole byte array.
                foreach (var b in sha256Hasher.ComputeHash(Encoding.UTF8.GetBytes(unhashedUserID + salt), 0, Encoding.UTF8.GetByteCount(unhashedUserID + salt)))
                {
                    builder.Append(b.ToString("x2"));
                }
                return builder.ToString();
            }
            catch
            {
                return null;
            }
        }

        public static HttpContent getHTTPvalue(string googleVersion, string googleTrackingID, string googleT, string googleAppStandard, string AppName, string AppVersion, string eventClicked)
        {
            string GUID = hashUserID();
            // This fallback keeps the "cid" field from ever being null when hashing fails.
            if (GUID == null)
            {
                GUID = "unhashedUser";
            }
            try
            {
                // "an" and "cd" are dotted joins; for example, AppName "App" and eventClicked
                // "Save" give cd "App.Save".
                HttpContent httpEvent = new FormUrlEncodedContent(new[]
            {

                 new KeyValuePair<string, string>("v", googleVersion),
                 new KeyValuePair<string, string>("tid", googleTrackingID),
                 new KeyValuePair<string, string>("cid",GUID),

                 new KeyValuePair<string, string>("t", googleT),

                 new KeyValuePair<string, string>("an", googleAppStandard + '.' + AppName),
                 new KeyValuePair<string, string>("av", AppVersion),
                 new KeyValuePair<string, string>("cd", AppName + '.' + eventClicked),
                 });
                return httpEvent;
            }
            catch {
                return null;
            }

        }

        public static bool sendAnalyticsCheck()
        {
            try
            {
                // A missing value, or any exception while reading it, counts as opted in (true).
                if (Registry.GetValue(@"HKEY_LOCAL_MACHINE\Software\WOW6432Node\NorleLor\CADD\Analytics", "OptIn", null) != null)
                {
                    string optIn = (string)Registry.GetValue(@"HKEY_LOCAL_MACHINE\Software\WOW6432Node\NorleLor\CADD\Analytics", "OptIn", null);

                    // Only the exact string "TRUE" matches here; "false" in any letter case
                    // returns false, and every other string returns true.
                    if (optIn == "TRUE")
                    {
                        return true;
                    }
                    else if (optIn.ToUpper() == "FALSE")
                    {
                        return false;
                    }
                    else { return true; }
                }
                else
                {
                    return true;
                }
            }
            catch (Exception)
            {
                return true;
            }
        }
    }


}
