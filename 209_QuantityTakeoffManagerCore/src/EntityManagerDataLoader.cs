/*
 * Reads an object's entity manager extended data into a fresh EntityManagerData and attaches it to
 * the takeoff object only when the registered application name matches one expected value. Entries
 * are matched by DXF group code: 1001 gives the application name, 1070 an integer value, and 1000
 * strings in key=value form. Any exception is shown in a message box and leaves the takeoff object
 * untouched.
 */
using Autodesk.AutoCAD.DatabaseServices;
using System.Windows.Forms;

namespace QuantityTakeoffManagerCore
{
    internal class EntityManagerDataLoader
    {
        /// <summary>
        /// Entries are read in order, so a later entry for the same key overwrites an earlier one.
        /// With several application sections the values are merged, and only the last application
        /// name seen decides whether anything is attached.
        /// </summary>
        public static void LoadEntityManagerData(QuantityTakeoffObjectData quantityTakeoffObjectData)
        {
            try
            {
                var emData = new EntityManagerData();

                foreach (TypedValue item in quantityTakeoffObjectData.EntityManagerXData.EntityManagerXDataList)
                {
                    // TypeCode is a short, so its string form is the bare number.
                    if (item.TypeCode.ToString() == "1001")
                    {
                        emData.ApplicationName = item.Value.ToString();
                    }

                    if (item.TypeCode.ToString() == "1070")
                    {
                        emData.Value = item.Value.ToString();
                    }

                    if (item.TypeCode.ToString() == "1000")
                    {
                        var value = item.Value.ToString();

                        // Prefixes are tested in this order and the first match wins;
                        // "ComputeMethodType=" does not start with "ComputeMethod=" because of the
                        // equals sign, so the two keys stay apart.
                        if (value.StartsWith("PayItem="))
                        {
                            // Stripping the key leaves the raw text, e.g. "PayItem=0101 1" gives
                            // "0101 1"; each key below is handled the same way.
                            var payItem = value.Replace("PayItem=", "");
                            emData.PayItem = payItem;
                        }
                        else if (value.StartsWith("Description="))
                        {
                            var desc = value.Replace("Description=", "");
                            emData.Description = desc;
                        }
                        else if (value.StartsWith("Layer="))
                        {
                            var lay = value.Replace("Layer=", "");
                            emData.Layer = lay;
                        }
                        else if (value.StartsWith("Block="))
                        {
                            var block = value.Replace("Block=", "");
                            emData.Block = block;
                        }
                        else if (value.StartsWith("ComputeMethod="))
                        {
                            var compMthd = value.Replace("ComputeMethod=", "");
                            emData.ComputeMethod = compMthd;
                        }
                        else if (value.StartsWith("ComputeMethodType="))
                        {
                            var compMthdType = value.Replace("ComputeMethodType=", "");
                            emData.ComputeMethodType = compMthdType;
                        }
                        else if (value.StartsWith("QuantityFactor="))
                        {
                            var quantityFactor = value.Replace("QuantityFactor=", "");
                            emData.QuantityFactor = quantityFactor;
                        }
                        else if (value.StartsWith("BlockScale="))
                        {
                            var blkScale = value.Replace("BlockScale=", "");
                            emData.BlockScale = blkScale;
                        }
                        else if (value.StartsWith("BlockLibrary="))
                        {
                            var blkLibrary = value.Replace("BlockLibrary=", "");
                            emData.BlockLibrary = blkLibrary;
                        }
                        else if (value.StartsWith("CategoryPath="))
                        {
                            var catPath = value.Replace("CategoryPath=", "");
                            emData.CategoryPath = catPath;
                        }
                        else if (value.StartsWith("AlignmentName="))
                        {
                            var algntName = value.Replace("AlignmentName=", "");
                            emData.AlignmentName = algntName;
                        }
                        else if (value.StartsWith("adhoc="))
                        {
                            // Adhoc entries are comma-separated: the first part names the field
                            // with its quotes, and the fourth part is the value. For example,
                            // adhoc="CYCLES" followed by two other parts and then "3" sets Cycles
                            // to 3.
                            string[] strArray = value.Split(',');

                            // Names are compared exactly, including case and quotes, and any adhoc
                            // name not listed here is ignored.
                            if (strArray[0] == "adhoc=\"BARRIER WIDTH\"")
                            {
                                // Only double quotes are removed from the value. An entry with
                                // fewer than four parts makes the index throw, which ends the
                                // whole load through the catch below.
                                emData.BarrierWidth = strArray[3].Replace("\"", "");
                            }

                            if (strArray[0] == "adhoc=\"CONST. PHASE\"")
                            {
                                emData.ConstructionPhase = strArray[3].Replace("\"", "");
                            }

                            if (strArray[0] == "adhoc=\"CYCLES\"")
                            {
                                emData.Cycles = strArray[3].Replace("\"", "");
                            }

                            if (strArray[0] == "adhoc=\"DURATION\"")
                            {
                                emData.Duration = strArray[3].Replace("\"", "");
                            }

                            if (strArray[0] == "adhoc=\"FREQUENCY\"")
                            {
                                emData.Frequency = strArray[3].Replace("\"", "");
                            }

                            if (strArray[0] == "adhoc=\"DESIGN NOTES\"")
                            {
                                emData.DesignNotes = strArray[3].Replace("\"", "");
                            }

                            if (strArray[0] == "adhoc=\"FUNCTION\"")
                            {
                                emData.Function = strArray[3].Replace("\"", "");
                            }

                            if (strArray[0] == "adhoc=\"LENGTH RESTRICTION\"")
                            {
                                emData.LengthRestriction = strArray[3].Replace("\"", "");
                            }
                        }
                    }
                }

                // Only load if entity has be tagged by PELTELIN Entity Manager
                if (emData.ApplicationName == "ZalroRa")
                {
                    // The object is attached only here, after every entry has been read, so a
                    // partly filled instance is never left on the takeoff object.
                    quantityTakeoffObjectData.EntityManagerData = emData;
                }
            }
            catch (System.Exception ex)
            {
                // The failure is reported without rethrowing, so the caller continues with
                // EntityManagerData unchanged.
                MessageBox.Show("Unable to load Entity Manger Data!\n\nMessage: " + ex.Message, "LoadEntityManagerData", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
    }
}
