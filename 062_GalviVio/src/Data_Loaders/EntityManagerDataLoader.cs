/*
 * Turns the raw extended-data entries already collected for one drawing object into a structured
 * record of named settings, and attaches that record to the object's takeoff data. It walks the
 * entries once and routes each one by its type code and, for text entries, by a key prefix, so a
 * later entry with the same key overwrites an earlier one. The record is attached only when the
 * application-name entry matches one expected string. Any exception is reported in a message box
 * and swallowed.
 */
using Autodesk.AutoCAD.DatabaseServices;
using GalviVio.Data_Classes;
using System;
using System.Windows.Forms;

namespace GalviVio.Data_Loaders
{
    class EntityManagerDataLoader
    {
        
        /// <summary>
        /// Must run after the object's EntityManagerXDataList has been filled. An empty list leaves
        /// every field at its default and ApplicationName unmatched, so nothing is attached. The
        /// result reaches the caller only through quantityTakeoffObjectData.EntityManagerData,
        /// because the method returns nothing.
        /// </summary>
        public static void LoadEntityManagerData(QuantityTakeoffObjectData quantityTakeoffObjectData)
        {
            try
            {
                // A fresh record is built on each call and is published only at the end, so a
                // failure midway never leaves a half-filled record on the object.
                EntityManagerData entityManagerData = new EntityManagerData();

                foreach (TypedValue entityManagerXDataValue in quantityTakeoffObjectData.EntityManagerXData.EntityManagerXDataList)
                {
                    // TypeCode is compared by its decimal text, so a code of 1001 yields "1001".
                    // If several entries carry this code, the last one decides the check at the
                    // end.
                    if (entityManagerXDataValue.TypeCode.ToString() == "1001")
                    {
                        entityManagerData.ApplicationName = entityManagerXDataValue.Value.ToString();
                    }

                    if (entityManagerXDataValue.TypeCode.ToString() == "1070")
                    {
                        entityManagerData.Value = entityManagerXDataValue.Value.ToString();
                    }

                    // Text entries are read in key=value form. The equals sign is part of each
                    // key, which keeps overlapping keys apart: "ComputeMethodType=A" does not
                    // start with "ComputeMethod=", and "BlockScale=2" does not start with
                    // "Block=". Text that matches none of the keys is ignored.
                    if (entityManagerXDataValue.TypeCode.ToString() == "1000")
                    {
                        string stringValue = entityManagerXDataValue.Value.ToString();

                        if (stringValue.StartsWith("PayItem="))
                        {
                            // Example: "PayItem=ABC" leaves "ABC".
                            string parameterValueString = stringValue.Replace("PayItem=", "");
                            entityManagerData.PayItem = parameterValueString;
                        }
                        else if (stringValue.StartsWith("Description="))
                        {
                            string parameterValueString = stringValue.Replace("Description=", "");
                            entityManagerData.Description = parameterValueString;
                        }
                        else if (stringValue.StartsWith("Layer="))
                        {
                            string parameterValueString = stringValue.Replace("Layer=", "");
                            entityManagerData.Layer = parameterValueString;
                        }
                        else if (stringValue.StartsWith("Block="))
                        {
                            string parameterValueString = stringValue.Replace("Block=", "");
                            entityManagerData.Block = parameterValueString;
                        }
                        else if (stringValue.StartsWith("ComputeMethod="))
                        {
                            string parameterValueString = stringValue.Replace("ComputeMethod=", "");
                            entityManagerData.ComputeMethod = parameterValueString;
                        }
                        else if (stringValue.StartsWith("ComputeMethodType="))
                        {
                            string parameterValueString = stringValue.Replace("ComputeMethodType=", "");
                            entityManagerData.ComputeMethodType = parameterValueString;
                        }
                        else if (stringValue.StartsWith("QuantityFactor="))
                        {
                            string parameterValueString = stringValue.Replace("QuantityFactor=", "");
                            entityManagerData.QuantityFactor = parameterValueString;
                        }

                        else if (stringValue.StartsWith("BlockScale="))
                        {
                            string parameterValueString = stringValue.Replace("BlockScale=", "");
                            entityManagerData.BlockScale = parameterValueString;
                        }
                        else if (stringValue.StartsWith("BlockLibrary="))
                        {
                            string parameterValueString = stringValue.Replace("BlockLibrary=", "");
                            entityManagerData.BlockLibrary = parameterValueString;
                        }
                        else if (stringValue.StartsWith("CategoryPath="))
                        {
                            string parameterValueString = stringValue.Replace("CategoryPath=", "");
                            entityManagerData.CategoryPath = parameterValueString;
                        }
                        else if (stringValue.StartsWith("AlignmentName="))
                        {
                            string parameterValueString = stringValue.Replace("AlignmentName=", "");
                            entityManagerData.AlignmentName = parameterValueString;
                        }
                        else if (stringValue.StartsWith("adhoc="))
                        {
                            // An adhoc entry is read as comma-separated fields, where the first
                            // holds the quoted key and the fourth holds the quoted value. Example:
                            // adhoc="CYCLES",x,y,"3" splits into four parts; parts[0] is
                            // adhoc="CYCLES", and parts[3] becomes 3 once its quotes are stripped.
                            char[] separator = new char[] { ',' };
                            string[] parts = stringValue.Split(separator);

                            // Keys are compared exactly, including case and quotes, and keys not
                            // listed here are ignored. A matching entry with fewer than four
                            // fields throws when parts[3] is read; the catch below reports it, and
                            // the object gets no record.
                            if (parts[0] == "adhoc=\"BARRIER WIDTH\"")
                            {
                                entityManagerData.BarrierWidth = parts[3].Replace("\"", "");
                            }
                            if (parts[0] == "adhoc=\"CONST. PHASE\"")
                            {
                                entityManagerData.ConstructionPhase = parts[3].Replace("\"", "");
                            }
                            if (parts[0] == "adhoc=\"CYCLES\"")
                            {
                                entityManagerData.Cycles = parts[3].Replace("\"", "");
                            }
                            if (parts[0] == "adhoc=\"DURATION\"")
                            {
                                entityManagerData.Duration = parts[3].Replace("\"", "");
                            }
                            if (parts[0] == "adhoc=\"FREQUENCY\"")
                            {
                                entityManagerData.Frequency = parts[3].Replace("\"", "");
                            }
                            if (parts[0] == "adhoc=\"DESIGN NOTES\"")
                            {
                                entityManagerData.DesignNotes = parts[3].Replace("\"", "");
                            }
                            if (parts[0] == "adhoc=\"FUNCTION\"")
                            {
                                entityManagerData.Function = parts[3].Replace("\"", "");
                            }
                            if (parts[0] == "adhoc=\"LENGTH RESTRICTION\"")
                            {
                                entityManagerData.LengthRestriction = parts[3].Replace("\"", "");
                            }
                        }
                    }
                }

                // Parsed values are kept only when the last application-name entry equals this
                // exact string. Otherwise they are dropped and the object's existing
                // EntityManagerData is left unchanged.
                if (entityManagerData.ApplicationName == "ZalroRa")
                {
                    quantityTakeoffObjectData.EntityManagerData = entityManagerData;
                }
            }
            catch (Exception ex)
            {
                // The exception is not rethrown, so the caller carries on as if loading had
                // finished, and a message box appears for each failing object.
                MessageBox.Show(@"Unable to load Entity Manger Data!" + "\n\n" + @"Message: " + ex.Message, @"LoadEntityManagerData",
                    MessageBoxButtons.OK, MessageBoxIcon.Error);            
            }
        }
    }
}
