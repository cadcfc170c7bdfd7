/*
 * Reads a drawing file from disk without opening it in the editor, collects the structures and
 * pipes whose ids GetIds returns, and hands them to ExportXML to be written as XML. GetDrainage
 * drives the run by opening a side database and one transaction. It then passes each id and that
 * transaction to AddStructure or AddPipe, which append to lists that GetDrainage owns.
 * AddStructure calls GetSizes to fill three numbers from the structure's extended data. Each of
 * these methods catches its own exceptions, so one bad object is skipped rather than stopping the
 * run.
 */
using System;
using System.Collections.Generic;

using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Runtime;
using  Autodesk.Aec.Geometry ;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.ApplicationServices;
using Autodesk.AutoCAD.Colors;
using System.Xml.Serialization;




namespace PelteNia
{
    public static partial class DrawingImport
    {
        /// <summary>
        /// Entry point called from the scripting language with two arguments, the drawing path and
        /// the output XML path. It returns T when the export completes and an empty result buffer
        /// otherwise.
        /// </summary>
        [LispFunction("PELTELINDrainage")]
        public static ResultBuffer GetDrainage(ResultBuffer args)
        {
            // Stays empty unless the export below runs to the end, so the caller receives nil on
            // missing arguments or on any failure caught here.
            ResultBuffer rb_ret = new ResultBuffer();

            if (args == null)
                return rb_ret;

            try
            {
                // Get the arguments as expected:
                // 1.DwgName; 2.SaveFile

                TypedValue[] vals = args.AsArray();

                string DwgFileName;
                string TargetFileName;

                // Arguments are read by position; with fewer than two values this throws inside
                // the try and the result stays empty.
                DwgFileName = vals[0].Value.ToString();

                TargetFileName = vals[1].Value.ToString();

                List<StructureItem> structureItems = new List<StructureItem>();

                List<PipeItem> pipeItems = new List<PipeItem>();

                // The database is built empty and without a document, so the file is read into
                // memory rather than opened in the editor; the using block disposes it once the
                // lists are filled.
                using (Database dwgDatabase = new Database(false, true))
                {
                    dwgDatabase.ReadDwgFile(DwgFileName, FileOpenMode.OpenForReadAndAllShare, true, null);
                    // Reads all objects in and releases the file, so the drawing is not held open
                    // while the objects are read.
                    dwgDatabase.CloseInput(true);

                    // One open-close transaction is shared by every helper call below; the objects
                    // they open are tied to it and are only read.
                    using (Transaction tr = dwgDatabase.TransactionManager.StartOpenCloseTransaction())
                    {
                        ObjectId[] ids = GetIds("AECC_STRUCTURE", dwgDatabase, tr);

                        //  Every structure

                        foreach (ObjectId id in ids)
                        {
                            AddStructure(structureItems, id, tr);
                        }

                        // AddPipe looks up its end structures by id itself, so the pipe pass does
                        // not depend on the structure list built above.
                        ids = GetIds("AECC_PIPE", dwgDatabase, tr);

                        //  Every pipe

                        foreach (ObjectId id in ids)
                        {
                            AddPipe(pipeItems, id, tr);
                        }

                        // Nothing was modified, so committing just ends the transaction.
                        tr.Commit();
                    }
                }

                // Runs after the database is disposed and uses only the values copied into the
                // items. ExportDrainage catches its own errors, so T is returned even if the file
                // could not be saved.
                ExportXML.ExportDrainage(structureItems, pipeItems, TargetFileName);

                rb_ret.Add(new TypedValue((int)LispDataType.T_atom));
            }
            catch
            {
            }

            return rb_ret;
        }


        
        /// <summary>
        /// Copies one structure's names, side, sizes and alignment position into a new
        /// StructureItem and appends it. Because the add comes last, an exception skips the
        /// structure entirely.
        /// </summary>
        internal static void AddStructure(List<StructureItem> structureItems, ObjectId structureId, Transaction tr)
        {
            try
            {
                StructureItem structureItem = new StructureItem();

                Structure structure = (Structure)tr.GetObject(structureId, OpenMode.ForRead);

                structureItem.name = structure.Name;

                structureItem.partSizeName = structure.PartSizeName;

                structureItem.partDescription = structure.PartDescription;

                // Zero counts as true, so a structure exactly on the alignment gets true; an
                // offset of -0.5 gives false.
                structureItem.side = structure.Offset >= 0;

                GetSizes(structureItem, structure, tr);
                
                
                // The alignment is opened only if its id is set, valid and not erased; otherwise
                // alignment and station keep their empty defaults.
                if (!structure.RefAlignmentId.IsNull)
                {
                    if (structure.RefAlignmentId.IsValid)
                    {
                        if (!structure.RefAlignmentId.IsErased)
                        {
                            if (!structure.RefAlignmentId.IsEffectivelyErased)
                            {
                                Alignment alignment = (Alignment)tr.GetObject(structure.RefAlignmentId, OpenMode.ForRead);

                                structureItem.alignment = alignment.Name;

                                // The station is written as text that takes station equations into
                                // account, not as the raw distance.
                                structureItem.station = alignment.GetStationStringWithEquations(structure.Station);
                            }
                        }                        
                    }
                }

                structureItems.Add(structureItem);
            }
            catch
            {
            }

           
        }

        /// <summary>
        /// Builds one PipeItem from the pipe and its end structures and appends it; an exception
        /// skips that pipe.
        /// </summary>
        internal static void AddPipe(List<PipeItem> pipeItems, ObjectId pipeId, Transaction tr)
        {
            try
            {
                PipeItem pipeItem = new PipeItem();

                Pipe pipe = (Pipe)tr.GetObject(pipeId, OpenMode.ForRead);

                pipeItem.name = pipe.Name;

                pipeItem.partSizeName = pipe.PartSizeName;

                // Convert.ToInt32 rounds halves to even, so 12.5 becomes 12 and 13.5 becomes 14.
                pipeItem.length = Convert.ToInt32(pipe.Length3DCenterToCenter);

                pipeItem.isRound = pipe.CrossSectionalShape == SweptShapeType.Circular;

                // Scaled by 12 before rounding: a width of 1.5 gives 18, while 0.375 gives 4.5,
                // which rounds to 4.
                pipeItem.diameter = Convert.ToInt32(pipe.InnerDiameterOrWidth * 12);

                // A pipe with no structure at an end keeps the empty name for that end.
                if (!pipe.StartStructureId.IsNull)
                {
                    Structure structureStart = (Structure)tr.GetObject(pipe.StartStructureId, OpenMode.ForRead);

                    pipeItem.structureStartName = structureStart.Name;
                }

                if (!pipe.EndStructureId.IsNull)
                {
                    Structure structureEnd = (Structure)tr.GetObject(pipe.EndStructureId, OpenMode.ForRead);

                    pipeItem.structureEndName = structureEnd.Name;
                }

                pipeItems.Add(pipeItem);
            }
            catch
            {
            }


        }

        /// <summary>
        /// Scans the entity's extended data as a flat list. A value of "LB", "SY" or "CY" raises a
        /// flag, and the next item is parsed as a double into the matching field, so the pair
        /// "LB","2.5" sets si.lb to 2.5.
        /// </summary>
        internal static void GetSizes(StructureItem si, Autodesk.AutoCAD.DatabaseServices.Entity ent, Transaction tr)
        {
            try
            {

                // With no extended data this is null and the loop throws; the catch leaves all
                // three values at 0.
                ResultBuffer xdata = ent.XData;

                bool lb = false;
                bool sy = false;
                bool cy = false;

                foreach (TypedValue xD in xdata)
                {
                    string Val = xD.Value.ToString();

                    // The pending value is consumed before the marker test, so a marker item is
                    // never parsed as a number. A non-numeric value throws and ends the scan, and
                    // fields already set keep their values.
                    if (lb)
                    {
                        // double.Parse follows the current culture's number format.
                        si.lb = double.Parse(Val);
                        lb = false;


                    }
                    else if (sy)
                    {
                        si.sy = double.Parse(Val);
                        sy = false;

                    }
                    else if (cy)
                    {
                        si.cy = double.Parse(Val);
                        cy = false;

                    }

                    if (Val == "LB")
                    {
                        lb = true;
                    }
                    else if (Val == "SY")
                    {
                        sy = true;
                    }
                    else if (Val == "CY")
                    {
                        cy = true;
                    }


                }
            }
            catch
            {

            }
        }



    }
}
