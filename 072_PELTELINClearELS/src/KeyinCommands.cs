/*
 * Two keyin handlers that work on the active design file through one static COM application
 * object, which AttachmentManager also uses. RunClearELS moves the elements of each in-use level
 * named in the XML file onto a TMPELS_ copy, deletes unused line styles, compresses and saves. It
 * then moves the elements back, deletes the copies and saves again; CreateTempLevel records each
 * copy name for this second pass. ReattachClearELS detaches and reattaches each qualifying
 * reference, carrying its settings through an AttachmentManager and its clip boundary through
 * ClipBoundaries.dll. It then deletes unused line styles, compresses and saves. Exceptions are
 * logged rather than shown.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using Bentley.Interop.MicroStationDGN;



namespace PELTELIN.ClearELS 
{
    class KeyinCommands
    {
        /// <summary>
        /// Created when the type is first used, and shared with every AttachmentManager.
        /// </summary>
        public static Application oMSApp = new ApplicationClass();

        /// <summary>
        /// Reset at the start of each RunClearELS; the restore pass walks it in creation order.
        /// </summary>
        public static List<string> tempLvlNames;

        //mdCLIP function declarations
        [DllImport("ClipBoundaries.dll", EntryPoint = "GetClipVertices", CallingConvention = CallingConvention.Cdecl)]
        public static extern IntPtr GetClipVertices(ref System.IntPtr clipP, int modelRefP, ref int nVertices, int view);

        /// <summary>
        /// ReClip applies the nVertices points at the pointer returned by GetClipVertices as the
        /// clip of reference modelRefP. Both functions use the cdecl convention and the integer
        /// native model ref handle.
        /// </summary>
        [DllImport("ClipBoundaries.dll", EntryPoint = "ReClip", CallingConvention = CallingConvention.Cdecl)]
        public static extern void ReClip(System.IntPtr points, int nVertices, int modelRefP);

        public static void RunClearELS(string uparsed)
        {
            try
            {
                oMSApp.CadInputQueue.SendCommand("Active Level Filter All Levels");

                tempLvlNames = new List<string>();

                /* determine which GEC Level names exist within Active File levels */
                List<string> activelvlnames = new List<string>();

                if (ClearELSApp.log != null) { ClearELSApp.log.WriteLine("DGN Level Count = " + oMSApp.ActiveModelReference.Levels.Count); }
                foreach (Level level in oMSApp.ActiveModelReference.Levels)
                {
                    // LevelNames reloads the XML on each access, so the file is parsed once per
                    // design level. If it fails to load, the value is null, this foreach throws,
                    // and the outer catch logs the exception.
                    foreach (string LvlName in ApplicationData.LevelNames)
                    {
                        // Names are compared after trimming both sides, but the XML spelling is
                        // what gets stored. A name listed twice in the XML is added twice.
                        if (LvlName.Trim().Equals(level.Name.Trim()) && level.IsInUse)
                        {
                            activelvlnames.Add(LvlName);
                        }
                    }
                }
                if (ClearELSApp.log != null) { ClearELSApp.log.WriteLine("Level Count = " + activelvlnames.Count); }
                /* move old GEC lvls to new temp lvls */
                foreach (string sLvl in activelvlnames)
                {
                    // For example, the elements of level Road move to a new level TMPELS_Road.
                    CreateTempLevel("TMPELS_" + sLvl);
                    Level2TempLevel(sLvl, "TMPELS_" + sLvl);
                }

                // These commands run while the listed levels' elements sit on the TMPELS_ copies,
                // and filedesign then saves the file.
                oMSApp.CadInputQueue.SendCommand("delete unused linestyles");
                oMSApp.CadInputQueue.SendCommand("compress");
                oMSApp.CadInputQueue.SendCommand("filedesign");


                /* remove temp lvls by moving their elements back to the original lvls and deleting the temp lvls */
                foreach (string tempLvlName in tempLvlNames)
                {
                    try
                    {
                        // Substring(7) drops the seven-character TMPELS_ prefix, so TMPELS_Road
                        // moves back to Road. The per-level try means one failure does not stop
                        // the other levels from being restored.
                        Level2TempLevel(tempLvlName, tempLvlName.Substring(7));
                        Level level = oMSApp.ActiveDesignFile.Levels.Find(tempLvlName);
                        if (level != null)
                        {
                            oMSApp.ActiveDesignFile.DeleteLevel(level);
                        }
                    }
                    catch (Exception ex)
                    {
                        if (ClearELSApp.log != null) { ClearELSApp.log.WriteLine("EXCEPTION - Delete temp level: " + ex.Message); }
                    }
                }

                oMSApp.CadInputQueue.SendCommand("filedesign");

                oMSApp.MessageCenter.AddMessage("FINISHED RUN CLEARELS.", "", MsdMessageCenterPriority.msdMessageCenterPriorityInfo, false);
            }
            catch (Exception ex)
            {
                if (ClearELSApp.log != null) { ClearELSApp.log.WriteLine("EXCEPTION - RunClearELS: " + ex.Message); }
            }
        }

        public static void CreateTempLevel(string sTmpLvl)
        {
            try
            {
                // The name is recorded before AddNewLevel, so it is still restored and deleted
                // later when the add throws, for example because the level remains from an earlier
                // run.
                tempLvlNames.Add(sTmpLvl);
                
                oMSApp.ActiveDesignFile.AddNewLevel(sTmpLvl);
                
                oMSApp.ActiveDesignFile.Levels.Rewrite();
            }
            catch{}//can throw exception if level already exists because of a failed run earlier which would be okay
        }

        /// <summary>
        /// Moves every element on level sLvl in the active model to level tmpLvl; it is used in
        /// both directions, onto the copy and back. If either level is not found in the design
        /// file, it logs the name and returns without moving anything.
        /// </summary>
        public static void Level2TempLevel(string sLvl, string tmpLvl)
        {
            ElementScanCriteria oSC = new ElementScanCriteriaClass();
            ElementEnumerator Elements;

            Level oLevel = oMSApp.ActiveDesignFile.Levels.Find(sLvl);
            Level oTmpLevel = oMSApp.ActiveDesignFile.Levels.Find(tmpLvl);

            if (oLevel == null) { 
                if (ClearELSApp.log != null) { ClearELSApp.log.WriteLine("BAD oLEVEL: " + sLvl); }
                return; 
            }
            if (oTmpLevel == null) { 
                if (ClearELSApp.log != null) { ClearELSApp.log.WriteLine("BAD oTmpLevel: " + tmpLvl); }              
                return; 
            }
            
            // Excluding all levels and then including one limits the scan to elements on oLevel.
            oSC.ExcludeAllLevels();
            oSC.IncludeLevel(oLevel);

            Elements = oMSApp.ActiveModelReference.Scan(oSC);

            while (Elements.MoveNext())
            {
                Element element = (Element)Elements.Current;
                element.Level = oTmpLevel; 
                element.Redraw();
                element.Rewrite();
            }
        }

        
        public static void ReattachClearELS(string uparsed)
        {
            try
            {               
                foreach (ModelReference modref in oMSApp.ActiveDesignFile.Models)
                {
                    List<Attachment> attachmentList = new List<Attachment>();
                    // The attachments are copied into a list first because the loop removes them
                    // from modref.Attachments.
                    foreach (Attachment att in modref.Attachments) { attachmentList.Add(att); }
                    foreach (Attachment yeti in attachmentList)
                    {
                        if (File.Exists(yeti.AttachName))
                        {
                            if (ClearELSApp.log != null) { ClearELSApp.log.WriteLine("Processing file: " + yeti.AttachModelName); }
                            if (ClearELSApp.log != null) { ClearELSApp.log.WriteLine("Processing model: " + yeti.AttachName); }

                            // An attachment is reattached only if its file exists, it is
                            // displayed, and its model name does not contain Default-3D. All
                            // others are left untouched.
                            if (yeti.DisplayFlag && !yeti.AttachModelName.Contains("Default-3D"))
                            {
                                if (ClearELSApp.log != null) { ClearELSApp.log.WriteLine("Valid Attachment: Processing"); }
                                AttachmentManager tempatt = new AttachmentManager();

                                tempatt.SaveAttachmentInfo(yeti, modref);

                                if (ClearELSApp.log != null) { ClearELSApp.log.WriteLine("Setting Vertices"); }
                                int vertexcount = 0;
                                IntPtr clipPointer = new IntPtr();

                                // The clip vertices are read from yeti's native handle, with view
                                // 0, before Remove. The returned pointer and vertexcount are kept
                                // for ReClip on the new attachment.
                                System.IntPtr tempPoints = GetClipVertices(ref clipPointer, yeti.MdlModelRefP(), ref vertexcount, 0);

                                if (ClearELSApp.log != null) { ClearELSApp.log.WriteLine("Capture Clip Bounds"); }


                                modref.Attachments.Remove(yeti);

                                if (ClearELSApp.log != null) { ClearELSApp.log.WriteLine("Attachment Removed"); }

                                Attachment tempAtt;
                                // A coincident attach is used when both origins are within 0.0001
                                // of zero and the XY angle is effectively zero; an angle of 5e-8
                                // still counts as zero. Any other case uses Add with the saved
                                // origins, true-scale setting and display flag.
                                if ((oMSApp.Point3dEqualTolerance(tempatt.MasterOrigin, oMSApp.Point3dZero(), .0001) 
                                    && oMSApp.Point3dEqualTolerance(tempatt.AttachmentOrigin, oMSApp.Point3dZero(), .0001)) 
                                    && DoubleIsEffectivelyZero(tempatt.XYAngle))
                                {
                                    tempAtt = modref.Attachments.AddCoincident1(tempatt.AttachName, tempatt.ModelName, tempatt.LogicalName, tempatt.Description,
                                        MsdAddAttachmentFlags.msdAddAttachmentElementsVisible | MsdAddAttachmentFlags.msdAddAttachmentFlagCoincidentWorld);
                                }
                                else
                                {
                                    tempAtt = modref.Attachments.Add(tempatt.AttachName, tempatt.ModelName, tempatt.LogicalName, tempatt.Description, tempatt.MasterOrigin,
                                    tempatt.AttachmentOrigin, tempatt.TrueScale, tempatt.DisplayFlag);
                                }
                                
                                if (ClearELSApp.log != null) { ClearELSApp.log.WriteLine("New Attachment Created"); }


                                ReClip(tempPoints, vertexcount, tempAtt.MdlModelRefP());

                                if (ClearELSApp.log != null) { ClearELSApp.log.WriteLine("Reclipping Attachment"); }

                                // The new attachment is rewritten after reclipping and before
                                // UpdateAttacmentInfo applies the saved settings and rewrites it
                                // again.
                                tempAtt.Rewrite();

                                tempatt.UpdateAttacmentInfo(tempAtt);

                                if (ClearELSApp.log != null) { ClearELSApp.log.WriteLine("Attachment Update Complete"); }

                            }
                        }
                    }
                }

                if (oMSApp.ActiveDesignFile.Views[1].IsOpen)
                {
                    if (ClearELSApp.log != null) { ClearELSApp.log.WriteLine("Refresh View 1"); }
                    oMSApp.CadInputQueue.SendKeyin("update all;selview 1");
                }

                if (ClearELSApp.log != null) { ClearELSApp.log.WriteLine("Delete unsused linestyles"); }
                oMSApp.CadInputQueue.SendCommand("delete unused linestyles");

                if (ClearELSApp.log != null) { ClearELSApp.log.WriteLine("Compress and Save Settings"); }
                oMSApp.CadInputQueue.SendCommand("compress");
                oMSApp.CadInputQueue.SendCommand("filedesign");

                if (ClearELSApp.log != null) { ClearELSApp.log.WriteLine("Finished re-attachment"); }
                oMSApp.MessageCenter.AddMessage("FINISHED REATT CLEARELS", "", MsdMessageCenterPriority.msdMessageCenterPriorityInfo, false);

            }
            catch (Exception ex)
            {
                if (ClearELSApp.log != null) { ClearELSApp.log.WriteLine("EXCEPTION - ReattachClearELS: " + ex.Message); }
            }
        }

        /*
         * Added for keyin limitation that maxes out the precision
         * at 7 decimal places.
         */
        private static bool DoubleIsEffectivelyZero(double angle)
        {
            // Returns true when the angle lies within 1e-7 of zero, with both bounds included:
            // 1e-7 gives true and 2e-7 gives false.
            if (angle > .0000001 || angle < -.0000001)
            {
                return false;
            }
            return true;
        }

    }
}
