/*
 * Wraps native document-management client functions from dmscli.dll and dmsgen.dll through
 * P/Invoke. It reads the current user's working directory setting, checks whether a document
 * selected by GUID is checked out to the current user or has an up-to-date local copy, and fetches
 * a document copy into a local folder. Document GUIDs are passed to native code as the 16-byte
 * array from Guid.ToByteArray. Failures are reported through return values, an empty string or
 * false, rather than exceptions.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;

namespace Bentley.RalmeNo.GeometryModel
{
    public static class DTMProjectWiseIntegration
    {
        public static string PW_WORKDIR = "PW_WORKDIR:";
        private static int AADMS_PAR = 100;
        /// <summary>
        /// These fetch flags are distinct bits, so CopyOutPWFile can combine them by adding.
        /// </summary>
        private const int AADMS_DOCFETCH_COPYOUT = 2;
        private const int AADMS_DOCFETCH_ACCEPT_CHECKOUTS = 32;
        private const int AADMS_DOCFETCH_IGNORE_UPTODATECOPY = 2097152;
        /// <summary>
        /// Works out to 100 + 71 = 171; static initializers run in textual order, so AADMS_PAR is
        /// already set here.
        /// </summary>
        private static int AADMS_PAR_WRK_WORKING_DIRECTORY = AADMS_PAR + 71;
        /// <summary>
        /// A failed fetch with this error id is still reported as success by CopyOutPWFile.
        /// </summary>
        private const int AAERR_DMS_ERR_CO_LOCATION_IS_USED = 58218;
        private const int DOC_PROP_IS_OUT_TO_ME = 19;
        [DllImport("dmscli.dll", EntryPoint = "aaApi_ParseDocumentMonikerString", CharSet = CharSet.Unicode, CallingConvention = CallingConvention.Cdecl)]
        public static extern bool ParseDocumentMonikerString([MarshalAs(UnmanagedType.LPWStr)] String monikerString, IntPtr dataSourcePointer, StringBuilder dataSourceName, byte[] guidByteArray);
    
        [DllImport("dmsgen.dll", CharSet = CharSet.Unicode, CallingConvention = CallingConvention.Cdecl)]
        private static extern bool aaApi_GetCurrentDirectory(StringBuilder dataSourceName, int dataSourceLen);
    
        [DllImport("dmscli.dll", CharSet = CharSet.Unicode, CallingConvention = CallingConvention.Cdecl)]
        private static extern int aaApi_GetUserStringSetting(int param, StringBuilder sb, int length);
    
        [DllImport("dmscli.dll", CharSet = CharSet.Unicode)]
        private static extern int aaApi_SelectUser(int userID);
    
        [DllImport("dmscli.dll", CallingConvention = CallingConvention.Cdecl)]
        private static extern int aaApi_GetCurrentUserId();
    
        [DllImport("dmscli.dll", CharSet = CharSet.Unicode)]
        private static extern bool aaApi_GUIDFetchDocumentFromServer(uint flags, byte[] fileGuid, string filePath, System.Text.StringBuilder returnName, int returnNameSize);
    
        [DllImport("dmsgen.dll", CallingConvention = CallingConvention.Cdecl)]
        private static extern int aaApi_GetLastErrorId();
    
        [DllImport("dmscli.dll")]
        private static extern int aaApi_GUIDSelectDocument(byte[] fileGuid);
    
        [DllImport("dmscli.dll", CharSet = CharSet.Unicode)]
        private static extern int aaApi_GetDocumentNumericProperty(int propertyID, int index);
    
        [DllImport("dmscli.dll", CharSet = CharSet.Unicode)]
        private static extern bool aaApi_GUIDIsDocumentCopyUpToDate(byte[] fileGuid);
        
        /// <summary>
        /// Selects the current user, reads the working-directory setting into a 512-character
        /// buffer, lowercases it, turns forward slashes into backslashes and appends one backslash.
        /// For example "C:/Work/Proj" becomes "c:\work\proj\". Returns an empty string if user
        /// selection does not return 1 or any exception is thrown.
        /// </summary>
        public static String GetPWWorkingDirectory()
        {
            try
            {
                int userId = aaApi_GetCurrentUserId();
                if (aaApi_SelectUser(userId) == 1)
                {
                    StringBuilder outString = new StringBuilder(512);
                    int result = aaApi_GetUserStringSetting(AADMS_PAR_WRK_WORKING_DIRECTORY, outString, 512);
                    if (outString != null)
                    {
                        String sout = outString.ToString().ToLower().Replace("/", "\\");
                        return sout + "\\";
                    }
                }
            }
            catch { }
            return String.Empty;
        }

        public static bool IsPWFileCheckedOutToMe(Guid fileGuid)
        {
            // The document must be selected before its numeric property can be read; if selection
            // does not return 1, the answer is false.
            if (aaApi_GUIDSelectDocument(fileGuid.ToByteArray()) == 1)
            {
                int isCheckedOutToMe = aaApi_GetDocumentNumericProperty(DOC_PROP_IS_OUT_TO_ME, 0);
                // Any nonzero property value counts as checked out to the current user.
                return Convert.ToBoolean(isCheckedOutToMe);
            }
            return false;
        }

        public static bool IsPWFileUpToDate(Guid fileGuid)
        {
            bool isUpToDate = false;
            isUpToDate = aaApi_GUIDIsDocumentCopyUpToDate(fileGuid.ToByteArray());
            return isUpToDate;
        }

        /// <summary>
        /// Fetches the document into the folder of fullPathFileName, creating that folder if it is
        /// missing. With forceCopyOut the fetch also accepts checked-out documents and ignores an
        /// up-to-date local copy. Returns false on any exception.
        /// </summary>
        public static bool CopyOutPWFile(Guid fileGuid, string fullPathFileName, bool forceCopyOut)
        {
            bool ret;
            try
            {
                int returnNameSize = 0;

                // For "C:\a\b.dgn" this gives "C:\a"; a null or empty directory skips folder
                // creation, and only the directory is passed to the fetch call.
                string dirName = Path.GetDirectoryName(fullPathFileName);
                if ((!String.IsNullOrEmpty(dirName)) && (!Directory.Exists(dirName)))
                {
                    Directory.CreateDirectory(dirName);
                }

                uint flags = AADMS_DOCFETCH_COPYOUT; //do not set the Checkout bit, Copy file as readonly
                if (forceCopyOut)
                {
                    // With both extra flags the value is 2 + 32 + 2097152 = 2097186.
                    flags += AADMS_DOCFETCH_ACCEPT_CHECKOUTS; //force copy the file, if has been Checked Out
                    flags += AADMS_DOCFETCH_IGNORE_UPTODATECOPY; //force copy the file, if Up-To-Date
                }

                ret = aaApi_GUIDFetchDocumentFromServer(flags, fileGuid.ToByteArray(), dirName,
                                       null, returnNameSize);
                if (!ret)
                {
                    // The error id is read right after the failed fetch, before any other native
                    // call.
                    int errorId = GetLastError();
                    if (errorId == AAERR_DMS_ERR_CO_LOCATION_IS_USED)
                        ret = true;
                }
            }
            catch
            {
                ret = false;
            }

            return ret;
        }

        /// <summary>
        /// Returns the id of the last native error, as used by CopyOutPWFile.
        /// </summary>
        public static int GetLastError()
        {
            return aaApi_GetLastErrorId();
        }
    }
}
