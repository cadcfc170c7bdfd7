using System.IO;
using System.Linq;
using Common.AECObjects;

namespace Common
{
    /// <summary>
    /// The pay-item database lookups the sign plug-in calls (written from its calls; the
    /// MicroStation copy in 202_Common reads the host's configuration variables, which this host lacks).
    /// </summary>
    public class PayItemDBUtility
    {
        /// <summary>
        /// The AEC merge database; nothing in the sign plug-in loads one, so units default to "EA".
        /// </summary>
        public static AECMergeDatabase aecdb;

        public static string GetUnitOfMeasureFromAECMerge(string payitemnumber)
        {
            var payItem = aecdb?.payItems?.FirstOrDefault(pitem => pitem.payItemID.ID == payitemnumber);
            if (payItem == null)
            {
                return "EA";
            }
            return payItem.unitOfMeasure.units;
        }

        /// <summary>
        /// The file in the organization's standards data folder when it exists, otherwise empty text.
        /// </summary>
        public static string GetDatabaseLocation(string dbFileName)
        {
            var organization = OrganizationUtility.PELTELINOrganization();
            if (string.IsNullOrWhiteSpace(organization))
            {
                LogUtility.LogTrace("Unable to find registry key,  PELTELIN_ORGANIZATION");
                return string.Empty;
            }
            var fullPath = Path.Combine(organization, "PELTELIN\\StandardsData\\" + dbFileName);
            return File.Exists(fullPath) ? fullPath : string.Empty;
        }
    }
}
