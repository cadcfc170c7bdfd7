/*
 * Carries a reference attachment's settings across a detach and reattach. SaveAttachmentInfo reads
 * three kinds of data into this object's properties and logs each one: per-view level display, COM
 * attachment properties, and MDL reference parameters. The MDL parameters are fetched through
 * P/Invoke using the attachment's native model ref handle. UpdateAttacmentInfo later writes those
 * values onto a newly created attachment and rewrites it. The two methods share only these
 * properties, so one instance serves one attachment and Save must run before Update. The
 * MicroStation application object comes from KeyinCommands.oMSApp when the instance is
 * constructed.
 */
using System;
using System.Runtime.InteropServices;
using Bentley.Interop.MicroStationDGN;
using System.Collections.Generic;



namespace PELTELIN.ClearELS 
{
    public class AttachmentManager
    {
        // MicroStation API objects
        Application oMSApp = null;

        // MicroStation mdlRefFile API objects
        [DllImport("stdmdlbltin.dll", CharSet = CharSet.Unicode, EntryPoint = "mdlRefFile_getParameters")]
        public static extern int mdlRefFile_getParameters(out int param, int paramIndex, int modelRefP);
        /// <summary>
        /// Both externs address a reference by its integer native model ref handle and a parameter
        /// index, named by the REFERENCE_ constants below. The getter writes the value into its out
        /// argument, and the setter takes it by value.
        /// </summary>
        [DllImport("stdmdlbltin.dll", CharSet = CharSet.Unicode, EntryPoint = "mdlRefFile_setParameters")]
        public static extern int mdlRefFile_setParameters(int param, int paramIndex, int modelRefP);

        //MDL enum constant values
        static int REFERENCE_SNAP = 2;
        static int REFERENCE_LOCATE = 3;
        static int REFERENCE_DISPLAY_HIDDEN = 19;
        static int REFERENCE_CLIPBACK = 34;
        static int REFERENCE_CLIPFRONT = 35;
        static int REFERENCE_TREAT_AS_ELEMENT = 67;
        static int REFERENCE_USEANNOTATIONSCALE = 71;
        static int REFERENCE_APPLICATIONLOCKED = 80;

        /// <summary>
        /// The int properties Snap, Locate, TreatAsElt, ClipBack, ClipFront, UseAnnotationScale,
        /// DisplayHidden and ApplicationLocked hold raw MDL parameter values read by index. The
        /// other properties copy COM attachment properties or values derived from them.
        /// </summary>
        public int UpdateOrder { get; set; }

        public string AttachName { get; set; }

        /// <summary>
        /// Taken from the ModelReference argument; in ReattachClearELS that is the model holding
        /// the attachment. ReattachClearELS passes it back to Attachments.Add as the model name.
        /// </summary>
        public string ModelName { get; set; }

        public string LogicalName { get; set; }

        public string Description { get; set; }

        /// <summary>
        /// ReattachClearELS uses both origins to choose between a coincident attach (each within
        /// 0.0001 of zero) and an attach placed at these points.
        /// </summary>
        public Point3d MasterOrigin { get; set; }

        public Point3d AttachmentOrigin { get; set; }

        public bool DisplayAsNested { get; set; }

        public int NestLevel { get; set; }

        public MsdNestOverrides NestOverrides { get; set; }

        public MsdNewLevelDisplay NewLevelDisplay { get; set; }

        public MsdGlobalLineStyleScale GlobalLineStyleScale { get; set; }

        public bool IsHidden { get; set; }

        public Matrix3d Rotation { get; set; }

        /// <summary>
        /// Angle in radians from Matrix3dIsXYRotation, or 0 when the rotation is not a pure XY
        /// rotation. It is the only rotation value that UpdateAttacmentInfo reapplies.
        /// </summary>
        public double XYAngle { get; set; }

        public double ScaleFactor { get; set; }

        public MsdRenderingMode Presentation { get; set; }

        public string NamedGroup { get; set; }

        public string RevisionNumber { get; set; }

        public GeographicCoordinateSystem GeoCoordSystem { get; set; }

        public double Transparency { get; set; }

        public int DisplayPriority { get; set; }

        public bool DisplayFlag { get; set; }

        public int Snap { get; set; }

        public int Locate { get; set; }

        public int TreatAsElt { get; set; }

        public bool ManipulateAsElement { get; set; }

        public bool TrueScale { get; set; }

        public bool LineStylesScaled { get; set; }

        public int ClipBack { get; set; }

        public int ClipFront { get; set; }

        public bool DisplayRasters { get; set; }

        public bool UsesLights { get; set; }

        public bool Plot3d { get; set; }

        public int UseAnnotationScale { get; set; }

        public int DisplayHidden { get; set; }

        public int ApplicationLocked { get; set; }


        /// <summary>
        /// Null until SaveAttachmentInfo runs. UpdateAttacmentInfo iterates it, so calling Update
        /// first throws, and the exception is caught and logged there.
        /// </summary>
        public List<AttLevels> attlevels { get; set;}



        /*
         * Saves away level settings and display info as well as many Attachemnt settings and parameters. 
         * Call this just before removing the Attachment and then call UpdateAttacmentInfo() after attaching the file again.
         */
        public void SaveAttachmentInfo(Attachment att, ModelReference md)
        {
            // Replaced on every call, so saving a second attachment with the same instance
            // discards the first one's level list.
            attlevels = new List<AttLevels>();


            //store the DisplayInViews for all relevant Levels
            ClearELSApp.log.WriteLine("Attachment Count: " + att.Levels.Count.ToString());
            // Each AttLevels keeps the level name, which UpdateAttacmentInfo later passes to
            // Levels.Find on the new attachment.
            foreach (Level level in att.Levels)
            {
                // Only in-use levels are saved. For a closed view, ViewIsOpen is false and
                // DisplayFlag keeps its default of false.
                if (level.IsInUse)
                {
                    AttLevels LevelDisplay = new AttLevels();
                    for (int ViewIndex = 1; ViewIndex <= 8; ViewIndex++)
                    {
                        // Design file views are numbered 1 to 8, so view N is stored in array slot
                        // N-1.
                        LevelDisplay.ViewIsOpen[ViewIndex-1] = oMSApp.ActiveDesignFile.Views[ViewIndex].IsOpen;
                        if (oMSApp.ActiveDesignFile.Views[ViewIndex].IsOpen)
                        {
                            LevelDisplay.DisplayFlag[ViewIndex-1] = level.get_IsEffectivelyDisplayedInView(oMSApp.ActiveDesignFile.Views[ViewIndex]);
                        }
                    }
                    LevelDisplay.Name = level.Name;
                    attlevels.Add(LevelDisplay);
                }
            }
            /* end save displayInViews */

            UpdateOrder = att.UpdateOrder;
            ClearELSApp.log.WriteLine("UpdateOrder: " + UpdateOrder.ToString());

            AttachName = att.AttachName;
            ClearELSApp.log.WriteLine("attachName: " + AttachName);

            ModelName = md.Name;
            ClearELSApp.log.WriteLine("modelName: " + ModelName);

            LogicalName = att.LogicalName;
            ClearELSApp.log.WriteLine("logicalName: " + LogicalName);

            Description = att.Description;
            ClearELSApp.log.WriteLine("attachDescription: " + Description);

            MasterOrigin = att.MasterOrigin;
            ClearELSApp.log.WriteLine("masterOrigin.X: " + MasterOrigin.X.ToString() + " .Y: " + MasterOrigin.Y.ToString() + " .Z: " + MasterOrigin.Z.ToString());
            
            AttachmentOrigin = att.AttachmentOrigin;
            ClearELSApp.log.WriteLine("attachOrigin.X: " + AttachmentOrigin.X.ToString() + " .Y: " + AttachmentOrigin.Y.ToString() + " .Z: " + AttachmentOrigin.Z.ToString());

            DisplayAsNested = att.DisplayAsNested;
            ClearELSApp.log.WriteLine("DisplayAsNested: " + DisplayAsNested.ToString());

            NestLevel = att.NestLevel;
            ClearELSApp.log.WriteLine("NestLevel: " + NestLevel.ToString());

            NestOverrides = att.NestOverrides;
            ClearELSApp.log.WriteLine("NestOverrides: " + NestOverrides.ToString());

            NewLevelDisplay = att.NewLevelDisplay;
            ClearELSApp.log.WriteLine("NewLevelDisplay: " + NewLevelDisplay.ToString());

            GlobalLineStyleScale = att.GlobalLineStyleScale;
            ClearELSApp.log.WriteLine("GlobalLineStyleScale: " + GlobalLineStyleScale.ToString());

            IsHidden = att.IsHidden;
            ClearELSApp.log.WriteLine("IsHidden: " + IsHidden.ToString());

            // angle starts at 0 and is set only when Matrix3dIsXYRotation succeeds, so a matrix it
            // cannot decompose stores an XYAngle of 0. For an angle of π/2, the second log line
            // shows 90.
            double angle = 0;
            Rotation = att.Rotation;
            // The copy is needed because Matrix3dIsXYRotation takes the matrix by ref.
            Matrix3d rotation = Rotation;
            
            if (oMSApp.Matrix3dIsXYRotation(ref rotation, ref angle))
            {
                ClearELSApp.log.WriteLine("XYAngle rad: " + angle.ToString());
                ClearELSApp.log.WriteLine("XYAngle deg: " + (180.0 * angle / Math.PI).ToString());
            }
            else
            {
                ClearELSApp.log.WriteLine("Unable to decompose matrix");
            }
            XYAngle = angle;

            ScaleFactor = att.ScaleFactor;
            ClearELSApp.log.WriteLine("scaleFactor: " + ScaleFactor.ToString());

            Presentation = att.Presentation;
            ClearELSApp.log.WriteLine("MsdRenderingMode presentation: " + Presentation.ToString());

            NamedGroup = att.NamedGroup;
            ClearELSApp.log.WriteLine("namedGroup: " + NamedGroup);

            RevisionNumber = att.RevisionNumber;
            ClearELSApp.log.WriteLine("revisionNumber: " + RevisionNumber);

            // When no GCS is returned, only a not-defined message is logged.
            GeoCoordSystem = att.GetGCS(true);
            if (GeoCoordSystem != null)
            {
                ClearELSApp.log.WriteLine("GCS Name: " + GeoCoordSystem.Name);
            }
            else
            {
                ClearELSApp.log.WriteLine("GCS NOT DEFINED");
            }

            Transparency = att.Transparency;
            ClearELSApp.log.WriteLine("tranparency: " + Transparency.ToString());

            DisplayPriority = att.DisplayPriority;
            ClearELSApp.log.WriteLine("displayPriority: " + DisplayPriority.ToString());

            // This is the attachment's own display flag, separate from the per-level, per-view
            // flags in attlevels. ReattachClearELS processes only attachments where it is true.
            DisplayFlag = att.DisplayFlag;
            ClearELSApp.log.WriteLine("DisplayFlag: " + DisplayFlag.ToString());

            int snap;
            // Each MDL value is read into a local because the extern takes an out int. The handle
            // is fetched from att.MdlModelRefP() on every call.
            mdlRefFile_getParameters(out snap, REFERENCE_SNAP, att.MdlModelRefP());
            Snap = snap;
            ClearELSApp.log.WriteLine("Snap: " + Snap.ToString());

            int locate;
            mdlRefFile_getParameters(out locate, REFERENCE_LOCATE, att.MdlModelRefP());
            Locate = locate;
            ClearELSApp.log.WriteLine("MDL Snap: " + Locate.ToString());

            int treatAsElt;
            mdlRefFile_getParameters(out treatAsElt, REFERENCE_TREAT_AS_ELEMENT, att.MdlModelRefP());
            TreatAsElt = treatAsElt;
            ClearELSApp.log.WriteLine("MDL TreatAsElt: " + TreatAsElt.ToString());

            ManipulateAsElement = att.ManipulateAsElement;
            ClearELSApp.log.WriteLine("ManipulateAsElement: " + ManipulateAsElement.ToString());

            TrueScale = att.IsTrueScale;
            ClearELSApp.log.WriteLine("trueScale: " + TrueScale.ToString());

            LineStylesScaled = att.LineStylesScaled;
            ClearELSApp.log.WriteLine("LineStylesScaled: " + LineStylesScaled.ToString());

            int clipBack;
            mdlRefFile_getParameters(out clipBack, REFERENCE_CLIPBACK, att.MdlModelRefP());
            ClipBack = clipBack;
            ClearELSApp.log.WriteLine("ClipBack: " + ClipBack.ToString());

            int clipFront;
            mdlRefFile_getParameters(out clipFront, REFERENCE_CLIPFRONT, att.MdlModelRefP());
            ClipFront = clipFront;
            ClearELSApp.log.WriteLine("ClipFront: " + ClipFront.ToString());

            DisplayRasters = att.DisplaysRasterReferences;
            ClearELSApp.log.WriteLine("DisplayRasters: " + DisplayRasters.ToString());

            UsesLights = att.UsesLights;
            ClearELSApp.log.WriteLine("UsesLights: " + UsesLights.ToString());

            Plot3d = att.Plot3d;
            ClearELSApp.log.WriteLine("Plot3d: " + Plot3d.ToString());

            int useAnnotationScale;
            mdlRefFile_getParameters(out useAnnotationScale, REFERENCE_USEANNOTATIONSCALE, att.MdlModelRefP());
            UseAnnotationScale = useAnnotationScale;
            ClearELSApp.log.WriteLine("UseAnnotationScale: " + UseAnnotationScale.ToString());

            int displayHidden;
            mdlRefFile_getParameters(out displayHidden, REFERENCE_DISPLAY_HIDDEN, att.MdlModelRefP());
            DisplayHidden = displayHidden;
            ClearELSApp.log.WriteLine("DisplayHidden: " + DisplayHidden.ToString());

            int applicationLocked;
            mdlRefFile_getParameters(out applicationLocked, REFERENCE_APPLICATIONLOCKED, att.MdlModelRefP());
            ApplicationLocked = applicationLocked;
            ClearELSApp.log.WriteLine("ApplicationLocked: " + ApplicationLocked.ToString());
        }


        /*
        * Updates a newly created Attachment object to match the values store from the saved off attachment.
        * This must be called after SaveAttachmentInfo in order to work with proper saved off values. 
        */
        public void UpdateAttacmentInfo(Attachment NewAtt)
        {
            // An exception skips every setting after the failing step and is only logged, which
            // can leave the new attachment partly updated.
            try
            {
                foreach (AttLevels attlevel in attlevels)
                {
                    // For each view that was open at save time, the view is opened again and the
                    // level's saved display in it is restored. Views that were closed at save time
                    // are left as they are.
                    Level temp = NewAtt.Levels.Find(attlevel.Name);
                    for (int ViewIndex = 1; ViewIndex <= 8; ViewIndex++)
                    {
                        if (attlevel.ViewIsOpen[ViewIndex-1])
                        {
                            oMSApp.ActiveDesignFile.Views[ViewIndex].IsOpen = true;
                            temp.set_IsDisplayedInView(oMSApp.ActiveDesignFile.Views[ViewIndex], attlevel.DisplayFlag[ViewIndex-1]);
                        }
                    }
                    // Rewrite runs after each saved level rather than once after the loop.
                    NewAtt.Levels.Rewrite();
                }

                NewAtt.UpdateOrder = UpdateOrder;


                NewAtt.DisplayAsNested = DisplayAsNested;

                NewAtt.NestLevel = NestLevel;

                NewAtt.NestOverrides = NestOverrides;

                NewAtt.NewLevelDisplay = NewLevelDisplay;

                NewAtt.GlobalLineStyleScale = GlobalLineStyleScale;

                NewAtt.IsHidden = IsHidden;

                // The rotation is applied once, using the first open view.
                for (int ViewIndex = 1; ViewIndex <= 8; ViewIndex++)
                {
                    // Rotates about the new master origin by the saved XY angle in the first open
                    // view; the angle is applied on top of the rotation the new attachment already
                    // has.
                    if (oMSApp.ActiveDesignFile.Views[ViewIndex].IsOpen)
                    {
                        oMSApp.Point3dZero();
                        // Rotate receives the new master origin, X and Y angles of 0 and the saved
                        // angle as the Z angle, in the context of the first open view. If all
                        // eight views are closed, no rotation is applied.
                        NewAtt.Rotate(NewAtt.MasterOrigin, 0.0, 0.0, XYAngle, oMSApp.ActiveDesignFile.Views[ViewIndex]);
                        break;
                    }                    
                }
                

                // The origins, logical name, description and true-scale setting are not set here;
                // ReattachClearELS supplies them when it creates the new attachment.
                NewAtt.ScaleFactor = ScaleFactor;

                NewAtt.Presentation = Presentation;

                NewAtt.NamedGroup = NamedGroup;

                NewAtt.RevisionNumber = RevisionNumber;

                NewAtt.Transparency = Transparency;

                NewAtt.DisplayPriority = DisplayPriority;

                NewAtt.DisplayFlag = DisplayFlag;

                // MDL parameters are written through the new attachment's native handle, in the
                // same order they were read.
                mdlRefFile_setParameters(Snap, REFERENCE_SNAP, NewAtt.MdlModelRefP());
                mdlRefFile_setParameters(Locate, REFERENCE_LOCATE, NewAtt.MdlModelRefP());
                mdlRefFile_setParameters(TreatAsElt, REFERENCE_TREAT_AS_ELEMENT, NewAtt.MdlModelRefP());

                NewAtt.ManipulateAsElement = ManipulateAsElement;

                NewAtt.LineStylesScaled = LineStylesScaled;

                mdlRefFile_setParameters(ClipBack, REFERENCE_CLIPBACK, NewAtt.MdlModelRefP());
                mdlRefFile_setParameters(ClipFront, REFERENCE_CLIPFRONT, NewAtt.MdlModelRefP());

                NewAtt.DisplaysRasterReferences = DisplayRasters;

                NewAtt.UsesLights = UsesLights;

                NewAtt.Plot3d = Plot3d;

                mdlRefFile_setParameters(UseAnnotationScale, REFERENCE_USEANNOTATIONSCALE, NewAtt.MdlModelRefP());
                mdlRefFile_setParameters(DisplayHidden, REFERENCE_DISPLAY_HIDDEN, NewAtt.MdlModelRefP());
                mdlRefFile_setParameters(ApplicationLocked, REFERENCE_APPLICATIONLOCKED, NewAtt.MdlModelRefP());
                
                // Writes the changed attachment properties back to the attachment.
                NewAtt.Rewrite();
            }
            catch (Exception ex)
            {
                if (ClearELSApp.log != null) { ClearELSApp.log.WriteLine("EXCEPTION - UpdateAttacmentInfo: " + ex.Message); }
            }

        }

        /// <summary>
        /// Relies on KeyinCommands.oMSApp, which that class's static field initializer creates.
        /// </summary>
        public AttachmentManager()
        {
            oMSApp = KeyinCommands.oMSApp;
        }

    }//end class AttachmentManager


}//end namespace PELTELIN.ClearELS
