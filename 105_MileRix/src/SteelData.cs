/*
 * Loads steel section tables into static lists, one list per shape family, and turns a chosen
 * section into the outline points of its cross-section in the active model. Either ReadXLSXFile (a
 * spreadsheet read with ClosedXML) or ReadDelimitedFile (space-separated text) fills the lists,
 * and both give each SteelShape a Key. CalculateShape switches on that Key to pick an outline,
 * scales every dimension by the active model's UorPerMaster, and lays the points out from the data
 * point of a DgnButtonEvent. The lists and selection fields are static and shared by every caller.
 * They stay empty until a reader has run, and each load adds to whatever earlier loads left.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.IO;

using Bentley.GeometryNET;
using Bentley.MstnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.DgnPlatformNET;
using Bentley.MicroStation.Manipulators;
using System.Windows.Forms;
using ClosedXML.Excel;
using System.Data;

namespace MileRix
{
    /// <summary>
    /// Has only static members and no instance state, so every caller of the class sees the same
    /// lists and selection.
    /// </summary>
    class SteelData
    {
        /// <summary>
        /// Scratch shape written by ReadDelimitedFile. After a load it refers to the last instance
        /// created, which may also sit in one of the lists, so changing it afterwards can change a
        /// stored entry.
        /// </summary>
        public static SteelShape tempshape = new SteelShape();
        /// <summary>
        /// Per-family section lists. Neither reader clears them, so loading a second file, or the
        /// same one twice, leaves duplicate entries. In CalculateShape the list an entry came from
        /// decides nothing; only the entry's Key does.
        /// </summary>
        public static List<SteelShape> wt = new List<SteelShape>();
        public static List<SteelShape> mt = new List<SteelShape>();
        public static List<SteelShape> c = new List<SteelShape>();
        public static List<SteelShape> mc = new List<SteelShape>();
        public static List<SteelShape> s = new List<SteelShape>();
        public static List<SteelShape> st = new List<SteelShape>();
        public static List<SteelShape> hp = new List<SteelShape>();
        public static List<SteelShape> m = new List<SteelShape>();
        public static List<SteelShape> l = new List<SteelShape>();
        public static List<SteelShape> pstd = new List<SteelShape>();
        public static List<SteelShape> pxs = new List<SteelShape>();
        public static List<SteelShape> pxxs = new List<SteelShape>();
        /// <summary>
        /// Filled only by ReadDelimitedFile; ReadXLSXFile has no branch that adds to it.
        /// </summary>
        public static List<SteelShape> ts = new List<SteelShape>();
        public static List<SteelShape> w = new List<SteelShape>();
        /// <summary>
        /// Filled only by ReadXLSXFile, from its HSS rows; ReadDelimitedFile never adds to hsss or
        /// hssr.
        /// </summary>
        public static List<SteelShape> hsss = new List<SteelShape>();
        public static List<SteelShape> hssr = new List<SteelShape>();

        /// <summary>
        /// Selection state shared across the program. Within this class only shapeSelection is
        /// written, by the W, HP and M branch of CalculateShape.
        /// </summary>
        public static List<SteelShape> selectionCollection = new List<SteelShape>();
        public static List<SteelShape> selectionCollectionAlt = new List<SteelShape>();
        public static List<string> firstSelectionCollection = new List<string>();
        public static List<string> secondSelectionCollection = new List<string>();
        public static List<string> thirdSelectionCollection = new List<string>();
        public static finalSelection combinedSelection = new finalSelection();
        public static SteelShape shapeSelection = new SteelShape();

        /// <summary>
        /// CalculateShape declares a local of the same name, so its results go to a new list that
        /// it returns, and this field is left as it is.
        /// </summary>
        public static List<DPoint3d> pointsToDraw = new List<DPoint3d>();
        public static bool ellDouble = false;

        /// <summary>
        /// Reads the sheet row by row, using the text in column 1 as the family tag and fixed
        /// columns for the dimensions. Each matching row becomes a new SteelShape whose Key is
        /// fixed by its family. Rows whose tag matches no case, such as a header row, are skipped.
        /// </summary>
        public static void ReadXLSXFile(string fileName, int worksheet)
        {
            string path = fileName;
            var wb = new XLWorkbook(path);
            // Worksheet(2) is the second sheet, because ClosedXML counts sheets from 1.
            var ws1 = wb.Worksheet(2);

            foreach (var row in ws1.Rows())
            {
                SteelShape ShapeData = new SteelShape();
                SteelShape tempShape = new SteelShape();

                // A switch on a string matches exactly and is case-sensitive, so a tag such as "w"
                // or "W " falls through and the row is dropped.
                switch (row.Cell(1).GetValue<string>())
                {
                    // Keys 1 to 10 go to the open sections. CalculateShape draws 1, 3 and 4 with
                    // one outline, 5 and 6 with another, and 8 and 9 with a third; 2, 7 and 10
                    // each have their own.
                    case "W":
                        ShapeData.ShapeType = "W";
                        // The W, WT, MT, C, MC, S, ST, HP and M rows all read the same columns:
                        // name in 3, D in 7, BF in 12, TW in 17, TF in 20 and K in 25.
                        ShapeData.Name = row.Cell(3).GetValue<string>();
                        ShapeData.Key = 1;
                        ShapeData.D = row.Cell(7).GetValue<double>();
                        ShapeData.TW = row.Cell(17).GetValue<double>();
                        ShapeData.TF = row.Cell(20).GetValue<double>();
                        ShapeData.BF = row.Cell(12).GetValue<double>();
                        ShapeData.K = row.Cell(25).GetValue<double>();
                        w.Add(ShapeData);
                        break;
                    case "WT":
                        ShapeData.ShapeType = "WT";
                        ShapeData.Name = row.Cell(3).GetValue<string>();
                        ShapeData.Key = 8;
                        ShapeData.D = row.Cell(7).GetValue<double>();
                        ShapeData.TW = row.Cell(17).GetValue<double>();
                        ShapeData.TF = row.Cell(20).GetValue<double>();
                        ShapeData.BF = row.Cell(12).GetValue<double>();
                        ShapeData.K = row.Cell(25).GetValue<double>();
                        wt.Add(ShapeData);
                        break;
                    case "MT":
                        ShapeData.ShapeType = "MT";
                        ShapeData.Name = row.Cell(3).GetValue<string>();
                        ShapeData.Key = 9;
                        ShapeData.D = row.Cell(7).GetValue<double>();
                        ShapeData.TW = row.Cell(17).GetValue<double>();
                        ShapeData.TF = row.Cell(20).GetValue<double>();
                        ShapeData.BF = row.Cell(12).GetValue<double>();
                        ShapeData.K = row.Cell(25).GetValue<double>();
                        mt.Add(ShapeData);
                        break;
                    case "C":
                        ShapeData.ShapeType = "C";
                        ShapeData.Name = row.Cell(3).GetValue<string>();
                        ShapeData.Key = 5;
                        ShapeData.D = row.Cell(7).GetValue<double>();
                        ShapeData.TW = row.Cell(17).GetValue<double>();
                        ShapeData.TF = row.Cell(20).GetValue<double>();
                        ShapeData.BF = row.Cell(12).GetValue<double>();
                        ShapeData.K = row.Cell(25).GetValue<double>();
                        c.Add(ShapeData);
                        break;
                    case "MC":
                        ShapeData.ShapeType = "MC";
                        ShapeData.Name = row.Cell(3).GetValue<string>();
                        ShapeData.Key = 6;
                        ShapeData.D = row.Cell(7).GetValue<double>();
                        ShapeData.TW = row.Cell(17).GetValue<double>();
                        ShapeData.TF = row.Cell(20).GetValue<double>();
                        ShapeData.BF = row.Cell(12).GetValue<double>();
                        ShapeData.K = row.Cell(25).GetValue<double>();
                        mc.Add(ShapeData);
                        break;
                    case "S":
                        ShapeData.ShapeType = "S";
                        ShapeData.Name = row.Cell(3).GetValue<string>();
                        ShapeData.Key = 2;
                        ShapeData.D = row.Cell(7).GetValue<double>();
                        ShapeData.TW = row.Cell(17).GetValue<double>();
                        ShapeData.TF = row.Cell(20).GetValue<double>();
                        ShapeData.BF = row.Cell(12).GetValue<double>();
                        ShapeData.K = row.Cell(25).GetValue<double>();
                        s.Add(ShapeData);
                        break;
                    case "ST":
                        ShapeData.ShapeType = "ST";
                        ShapeData.Name = row.Cell(3).GetValue<string>();
                        ShapeData.Key = 10;
                        ShapeData.D = row.Cell(7).GetValue<double>();
                        ShapeData.TW = row.Cell(17).GetValue<double>();
                        ShapeData.TF = row.Cell(20).GetValue<double>();
                        ShapeData.BF = row.Cell(12).GetValue<double>();
                        ShapeData.K = row.Cell(25).GetValue<double>();
                        st.Add(ShapeData);
                        break;
                    case "HP":
                        ShapeData.ShapeType = "HP";
                        ShapeData.Name = row.Cell(3).GetValue<string>();
                        ShapeData.Key = 3;
                        ShapeData.D = row.Cell(7).GetValue<double>();
                        ShapeData.TW = row.Cell(17).GetValue<double>();
                        ShapeData.TF = row.Cell(20).GetValue<double>();
                        ShapeData.BF = row.Cell(12).GetValue<double>();
                        ShapeData.K = row.Cell(25).GetValue<double>();
                        hp.Add(ShapeData);
                        break;
                    case "M":
                        ShapeData.ShapeType = "M";
                        ShapeData.Name = row.Cell(3).GetValue<string>();
                        ShapeData.Key = 4;
                        ShapeData.D = row.Cell(7).GetValue<double>();
                        ShapeData.TW = row.Cell(17).GetValue<double>();
                        ShapeData.TF = row.Cell(20).GetValue<double>();
                        ShapeData.BF = row.Cell(12).GetValue<double>();
                        ShapeData.K = row.Cell(25).GetValue<double>();
                        m.Add(ShapeData);
                        break;
                    case "L":
                        ShapeData.ShapeType = "L";
                        ShapeData.Name = row.Cell(3).GetValue<string>();
                        ShapeData.Key = 7;
                        // Angles are read by column letter; G is the same column as index 7, which
                        // the other families use for D. Only D, B, T and K are read here, and
                        // these are what the angle outline (Key 7) in CalculateShape uses.
                        ShapeData.D = row.Cell("G").GetValue<double>();
                        ShapeData.B = row.Cell("O").GetValue<double>();
                        ShapeData.T = row.Cell("V").GetValue<double>();
                        ShapeData.K = row.Cell(25).GetValue<double>();
                        l.Add(ShapeData);
                        break;
                    case "HSS":
                        // Both HSS kinds keep the name from column 3 and store column X as T.
                        ShapeData.Name = row.Cell(3).GetValue<string>();
                        ShapeData.T = row.Cell("X").GetValue<double>();
                        if (row.Cell("K").GetValue<string>() == "–")
                        {
                            ShapeData.ShapeType = "HSSS";
                            ShapeData.Key = 15;
                            ShapeData.HT = row.Cell("I").GetValue<double>();
                            ShapeData.B = row.Cell("N").GetValue<double>();
                            hsss.Add(ShapeData);
                        }
                        else
                        {
                            ShapeData.ShapeType = "HSSR";
                            ShapeData.Key = 16;
                            ShapeData.OD = row.Cell("K").GetValue<double>();
                            // The round outline (Key 16) in CalculateShape reads TW, not T, so the
                            // column X value is stored in both fields.
                            ShapeData.TW = row.Cell("X").GetValue<double>();
                            hssr.Add(ShapeData);
                        }
                        break;
                    case "PIPE":
                        ShapeData.Name = row.Cell(3).GetValue<string>();
                        // Pipes take OD from column 11 and ID from column 16. Both are set before
                        // the name decides which list the row joins.
                        ShapeData.OD = row.Cell(11).GetValue<double>();
                        ShapeData.ID = row.Cell(16).GetValue<double>();
                        // The order of the tests matters: "XXS" is tested before "XS" because any
                        // name containing XXS also contains XS. A pipe whose name holds none of
                        // STD, XXS or XS is read but added to no list.
                        if (ShapeData.Name.Contains("STD"))
                        {
                            ShapeData.ShapeType = "P";
                            ShapeData.Key = 12;
                            pstd.Add(ShapeData);
                        }
                        else if (ShapeData.Name.Contains("XXS"))
                        {
                            ShapeData.ShapeType = "PD";
                            ShapeData.Key = 14;
                            pxxs.Add(ShapeData);
                        }
                        else if (ShapeData.Name.Contains("XS"))
                        {
                            ShapeData.ShapeType = "PX";
                            ShapeData.Key = 13;
                            pxs.Add(ShapeData);
                        }
                        break;
                }
            }

            // Reports the loaded path on the MicroStation prompt line once every row has been
            // processed.
            NotificationManager.OutputPrompt("Loaded: " + path);
        }

        public static void ReadDelimitedFile(string docPath)
        {
            using (StreamReader sr = new StreamReader(docPath))
            {
                string line;

                // ReadLine returns null at the end of the file, which ends the loop. An empty line
                // gives no tokens and adds nothing.
                while ((line = sr.ReadLine()) != null)
                {
                    // Splitting on spaces with RemoveEmptyEntries lets columns be separated by any
                    // run of spaces. Tabs are not separators.
                    char[] delimiterChars = { ' ' };
                    string[] words = line.Split(delimiterChars, System.StringSplitOptions.RemoveEmptyEntries);
                    foreach (string word in words)
                    {
                        SteelShape ShapeData = new SteelShape();
                        tempshape = new SteelShape();
                        // A token containing ';' ends the line. The break leaves only the token
                        // loop, so the rest of that line is ignored and reading goes on with the
                        // next line. A line that starts with ';' adds nothing, while a ';' after
                        // the name still leaves the entry added.
                        if (word.Contains(';'))
                        {
                            break;
                        }
                        // The tests run in a fixed order (W, M, S, C, HP, L, P), and a token takes
                        // the first one that matches. A name holding both S and C is therefore
                        // read as an S family, and MT and MC are reached only inside the M test.
                        if (word.Contains('W'))
                        {
                            // This branch fills ShapeData. The other branches write into the static
                            // tempshape, which is replaced for each token, so each list entry is a
                            // separate instance.
                            if (word.Contains("WT"))
                            {
                                // The type strings here ("WT-Sections", "W-Sections" and so on)
                                // differ from the short tags that ReadXLSXFile stores. The same
                                // family therefore carries a different ShapeType depending on
                                // which reader loaded it; only the pipe strings agree.
                                ShapeData.ShapeType = "WT-Sections";
                                ShapeData.Name = words[0];
                                // Unlike in the spreadsheet reader, the Key comes from the file's
                                // second column, so the outline CalculateShape draws for this
                                // entry depends on that number.
                                ShapeData.Key = Convert.ToInt32(words[1]);
                                ShapeData.D = Convert.ToDouble(words[2]);
                                ShapeData.TW = Convert.ToDouble(words[3]);
                                // The text layout puts BF before TF (name, key, D, TW, BF, TF, K),
                                // so these branches need at least seven tokens. The W, WT, M, MT,
                                // MC, S, ST, C and HP branches all share this order.
                                ShapeData.BF = Convert.ToDouble(words[4]);
                                ShapeData.TF = Convert.ToDouble(words[5]);
                                ShapeData.K = Convert.ToDouble(words[6]);
                                wt.Add(ShapeData);
                            }
                            else
                            {
                                tempshape.ShapeType = "W-Sections";
                                tempshape.Name = words[0];
                                tempshape.Key = Convert.ToInt32(words[1]);
                                tempshape.D = Convert.ToDouble(words[2]);
                                tempshape.TW = Convert.ToDouble(words[3]);
                                tempshape.BF = Convert.ToDouble(words[4]);
                                tempshape.TF = Convert.ToDouble(words[5]);
                                tempshape.K = Convert.ToDouble(words[6]);
                                w.Add(tempshape);
                            }
                        }
                        else if (word.Contains('M'))
                        {
                            if (word.Contains("MT"))
                            {
                                tempshape.ShapeType = "MT-Sections";
                                tempshape.Name = words[0];
                                tempshape.Key = Convert.ToInt32(words[1]);
                                tempshape.D = Convert.ToDouble(words[2]);
                                tempshape.TW = Convert.ToDouble(words[3]);
                                tempshape.BF = Convert.ToDouble(words[4]);
                                tempshape.TF = Convert.ToDouble(words[5]);
                                tempshape.K = Convert.ToDouble(words[6]);
                                mt.Add(tempshape);
                            }
                            else if (word.Contains("MC"))
                            {
                                tempshape.ShapeType = "MC-Sections";
                                tempshape.Name = words[0];
                                tempshape.Key = Convert.ToInt32(words[1]);
                                tempshape.D = Convert.ToDouble(words[2]);
                                tempshape.TW = Convert.ToDouble(words[3]);
                                tempshape.BF = Convert.ToDouble(words[4]);
                                tempshape.TF = Convert.ToDouble(words[5]);
                                tempshape.K = Convert.ToDouble(words[6]);
                                mc.Add(tempshape);
                            }
                            else
                            {
                                tempshape.ShapeType = "M-Sections";
                                tempshape.Name = words[0];
                                tempshape.Key = Convert.ToInt32(words[1]);
                                tempshape.D = Convert.ToDouble(words[2]);
                                tempshape.TW = Convert.ToDouble(words[3]);
                                tempshape.BF = Convert.ToDouble(words[4]);
                                tempshape.TF = Convert.ToDouble(words[5]);
                                tempshape.K = Convert.ToDouble(words[6]);
                                m.Add(tempshape);
                            }
                        }
                        else if (word.Contains("S"))
                        {
                            // ST is tested before TS, so a token containing both letter pairs goes
                            // to the ST list.
                            if (word.Contains("ST"))
                            {
                                tempshape.ShapeType = "ST-Sections";
                                tempshape.Name = words[0];
                                tempshape.Key = Convert.ToInt32(words[1]);
                                tempshape.D = Convert.ToDouble(words[2]);
                                tempshape.TW = Convert.ToDouble(words[3]);
                                tempshape.BF = Convert.ToDouble(words[4]);
                                tempshape.TF = Convert.ToDouble(words[5]);
                                tempshape.K = Convert.ToDouble(words[6]);
                                st.Add(tempshape);
                            }
                            else if (word.Contains("TS"))
                            {
                                // Tubes use their own column order (BF, TW, D, then A), six tokens
                                // in all. CalculateShape has outlines only for keys 1 to 10 and 12
                                // to 16, so a tube whose file key is none of these yields an empty
                                // list.
                                tempshape.ShapeType = "Struc Tubes";
                                tempshape.Name = words[0];
                                tempshape.Key = Convert.ToInt32(words[1]);
                                tempshape.BF = Convert.ToDouble(words[2]);
                                tempshape.TW = Convert.ToDouble(words[3]);
                                tempshape.D = Convert.ToDouble(words[4]);
                                tempshape.A = Convert.ToDouble(words[5]);
                                ts.Add(tempshape);
                            }
                            else
                            {
                                tempshape.ShapeType = "S-Sections";
                                tempshape.Name = words[0];
                                tempshape.Key = Convert.ToInt32(words[1]);
                                tempshape.D = Convert.ToDouble(words[2]);
                                tempshape.TW = Convert.ToDouble(words[3]);
                                tempshape.BF = Convert.ToDouble(words[4]);
                                tempshape.TF = Convert.ToDouble(words[5]);
                                tempshape.K = Convert.ToDouble(words[6]);
                                s.Add(tempshape);
                            }
                        }
                        else if (word.Contains('C'))
                        {
                            tempshape.ShapeType = "C-Sections";
                            tempshape.Name = words[0];
                            tempshape.Key = Convert.ToInt32(words[1]);
                            tempshape.D = Convert.ToDouble(words[2]);
                            tempshape.TW = Convert.ToDouble(words[3]);
                            tempshape.BF = Convert.ToDouble(words[4]);
                            tempshape.TF = Convert.ToDouble(words[5]);
                            tempshape.K = Convert.ToDouble(words[6]);
                            c.Add(tempshape);
                        }
                        else if (word.Contains("HP"))
                        {
                            tempshape.ShapeType = "HP-Sections";
                            tempshape.Name = words[0];
                            tempshape.Key = Convert.ToInt32(words[1]);
                            tempshape.D = Convert.ToDouble(words[2]);
                            tempshape.TW = Convert.ToDouble(words[3]);
                            tempshape.BF = Convert.ToDouble(words[4]);
                            tempshape.TF = Convert.ToDouble(words[5]);
                            tempshape.K = Convert.ToDouble(words[6]);
                            hp.Add(tempshape);
                        }
                        else if (word.Contains('L'))
                        {
                            // Angles need six tokens and fill TF, TW, BF and K, in that order.
                            tempshape.ShapeType = "L";
                            tempshape.Name = words[0];
                            tempshape.Key = Convert.ToInt32(words[1]);
                            tempshape.TF = Convert.ToDouble(words[2]);
                            tempshape.TW = Convert.ToDouble(words[3]);
                            tempshape.BF = Convert.ToDouble(words[4]);
                            tempshape.K = Convert.ToDouble(words[5]);
                            l.Add(tempshape);
                        }
                        else if (word.Contains('P'))
                        {
                            // PD is tested before PX, and any other token with a P goes to the
                            // standard-pipe list. Pipes need four tokens: name, key, OD and ID.
                            if (word.Contains("PD"))
                            {
                                tempshape.ShapeType = "PD";
                                tempshape.Name = words[0];
                                tempshape.Key = Convert.ToInt32(words[1]);
                                tempshape.OD = Convert.ToDouble(words[2]);
                                tempshape.ID = Convert.ToDouble(words[3]);
                                pxxs.Add(tempshape);
                            }
                            else if (word.Contains("PX"))
                            {
                                tempshape.ShapeType = "PX";
                                tempshape.Name = words[0];
                                tempshape.Key = Convert.ToInt32(words[1]);
                                tempshape.OD = Convert.ToDouble(words[2]);
                                tempshape.ID = Convert.ToDouble(words[3]);
                                pxs.Add(tempshape);
                            }
                            else
                            {
                                tempshape.ShapeType = "P";
                                tempshape.Name = words[0];
                                tempshape.Key = Convert.ToInt32(words[1]);
                                tempshape.OD = Convert.ToDouble(words[2]);
                                tempshape.ID = Convert.ToDouble(words[3]);
                                pstd.Add(tempshape);
                            }
                        }
                    }
                }
                sr.Close();
            }
        }

        /// <summary>
        /// Builds the cross-section outline of one section at the point of a button event and
        /// returns the vertices in drawing order. The Key picks the outline; a Key with no case,
        /// such as 11, returns an empty list. Most outlines end on their first point. The W/HP/M
        /// and C outlines stop at their last corner, and the S and C outlines end with two extra
        /// entries that hold offsets rather than positions.
        /// </summary>
        public static List<DPoint3d> CalculateShape(SteelShape SelectedShape, DgnButtonEvent ev)
        {
            SteelShape shape = SelectedShape;
            List<DPoint3d> pointsToDraw = new List<DPoint3d>();
            // The active model is read on each call, so the scale follows whichever model is
            // active when the event arrives.
            DgnModel activeModel = Session.Instance.GetActiveDgnModel();
            ModelInfo mInfo = activeModel.GetModelInfo();
            // UorPerMaster is the number of storage units in one master unit of the active model.
            double unit = mInfo.UorPerMaster;

            // Only X and Y of the event point are read. Every point below is built from an X and a
            // Y alone.
            double ptCurX = ev.Point.X;
            double ptCurY = ev.Point.Y;

            // Each dimension is divided by 12 and multiplied by UorPerMaster. With UorPerMaster =
            // 10000, a D of 18 becomes 18 / 12 × 10000 = 15000 units, which is one and a half
            // master units.
            double shapeA = shape.A / 12 * unit;
            double shapeB = shape.B / 12 * unit;
            double shapeBF = shape.BF / 12 * unit;
            double shapeD = shape.D / 12 * unit;
            double shapeHT = shape.HT / 12 * unit;
            double shapeID = shape.ID / 12 * unit;
            double shapeK = shape.K / 12 * unit;
            double shapeOD = shape.OD / 12 * unit;
            double shapeT = shape.T / 12 * unit;
            double shapeTF = shape.TF / 12 * unit;
            double shapeTW = shape.TW / 12 * unit;

            // shapeFilletX = K − TF is used as a 45-degree step in the tee outline; K = 1 and TF =
            // 0.6 give 0.4. shapeFilletY is what remains of one flange outstand, (BF − TW)/2,
            // after that step; BF = 6 and TW = 0.5 give 2.75 − 0.4 = 2.35, so the tee's points
            // land back on ±BF/2.
            double shapeFilletX = shapeK - shapeTF;
            double shapeFilletY = (shapeBF - shapeTW) / 2 - shapeFilletX;
            // shapeFilletZ is the outstand left after two TF-sized diagonal steps, and only the ST
            // outline uses it. BF = 6, TW = 0.5 and TF = 0.6 give 2.75 − 1.2 = 1.55.
            double shapeFilletZ = (shapeBF - shapeTW) / 2 - shapeTF * 2;
            // A slope of 1/6 applied to flange tapers: a horizontal run of 1.2 changes Y by 0.2.
            double tan30 = 1.0 / 6.0;
            // halfWebOffset and filletOffset are not positions. They hold TW/2 and K − TF in X,
            // with 0 in Y, and are appended to the S and C results after the outline points.
            DPoint3d halfWebOffset = new DPoint3d(shapeTW / 2, 0);
            DPoint3d filletOffset = new DPoint3d(shapeK - shapeTF, 0);

            switch (shape.Key.ToString())
            {
                case "1":
                case "3":
                case "4":
                    //W-Sections; HP-Sections; M-Sections
                    DPoint3d pt1 = new DPoint3d(ptCurX, ptCurY);
                    pointsToDraw.Add(pt1);

                    DPoint3d pt2 = new DPoint3d(pt1.X + shapeBF / 2, pt1.Y);
                    pointsToDraw.Add(pt2);

                    //width of flange
                    DPoint3d pt3 = new DPoint3d(pt1.X + shapeBF / 2, pt1.Y + shapeTF);
                    pointsToDraw.Add(pt3);
                    DPoint3d pt4 = new DPoint3d(pt1.X + shapeTW / 2, pt1.Y + shapeTF);
                    pointsToDraw.Add(pt4);

                    //height of web
                    DPoint3d pt6 = new DPoint3d(pt1.X + shapeTW / 2, pt1.Y + shapeD - shapeTF);
                    pointsToDraw.Add(pt6);
                    DPoint3d pt7 = new DPoint3d(pt1.X + shapeBF / 2, pt1.Y + shapeD - shapeTF);
                    pointsToDraw.Add(pt7);

                    //height of flange again
                    DPoint3d pt9 = new DPoint3d(pt1.X + shapeBF / 2, pt1.Y + shapeD);
                    pointsToDraw.Add(pt9);
                    DPoint3d pt10 = new DPoint3d(pt1.X - shapeBF / 2, pt1.Y + shapeD);
                    pointsToDraw.Add(pt10);
                    DPoint3d pt11 = new DPoint3d(pt1.X - shapeBF / 2, pt1.Y + shapeD - shapeTF);
                    pointsToDraw.Add(pt11);

                    DPoint3d pt13 = new DPoint3d(pt1.X - shapeTW / 2, pt1.Y + shapeD - shapeTF);
                    pointsToDraw.Add(pt13);
                    DPoint3d pt14 = new DPoint3d(pt1.X - shapeTW / 2, pt1.Y + shapeTF);
                    pointsToDraw.Add(pt14);

                    DPoint3d pt16 = new DPoint3d(pt1.X - shapeBF / 2, pt1.Y + shapeTF);
                    pointsToDraw.Add(pt16);
                    DPoint3d pt17 = new DPoint3d(pt1.X - shapeBF / 2, pt1.Y);
                    pointsToDraw.Add(pt17);
                    // Only this branch records K on the shared shapeSelection, and it stores the
                    // unscaled table value, not shapeK.
                    shapeSelection.K = shape.K;
                    break;
                // S sections: 14 points that run from the click point round the tapered flanges
                // and web and back to the click point, followed by the two offsets. Each flange is
                // thinner than TF at its tip and thicker at the web by the same taper shift. The
                // far flange mirrors the near one, with its tips at D − (TF − shift) and its web
                // corners at D − (TF + shift).
                case "2":
                    //S-Sections
                    //flange taper section = BF
                    double FTSection = shapeBF / 4 - shapeTW / 4;

                    // FTSection = (BF − TW) / 4, half of one outstand. With BF = 4 and TW = 0.4 it
                    // is 0.9, so the taper shift is 0.9 / 6 = 0.15; with TF = 0.5 the flange is
                    // then 0.35 thick at the tip and 0.65 at the web face.
                    DPoint3d sPt1 = new DPoint3d(ptCurX, ptCurY);
                    pointsToDraw.Add(sPt1);

                    // From the click point the outline runs left to the flange tip at X − BF/2.
                    // The web faces later sit at X ± TW/2.
                    DPoint3d sPt2 = new DPoint3d(sPt1.X - shapeBF / 2, sPt1.Y);
                    pointsToDraw.Add(sPt2);

                    //define flange thickness
                    DPoint3d sPt3 = new DPoint3d(sPt2.X, sPt1.Y + shapeTF - (tan30 * FTSection));
                    pointsToDraw.Add(sPt3);

                    //following slope down of flange
                    DPoint3d sPt4 = new DPoint3d(sPt1.X + -shapeTW / 2, sPt1.Y + shapeTF + (tan30 * FTSection));
                    pointsToDraw.Add(sPt4);

                    //distance up to start other side of web
                    DPoint3d sPt5 = new DPoint3d(sPt4.X, sPt1.Y + shapeD - (shapeTF + (tan30 * FTSection)));
                    pointsToDraw.Add(sPt5);

                    //turn left for bottom flange
                    DPoint3d sPt6 = new DPoint3d(sPt1.X + -shapeBF / 2, sPt1.Y + shapeD - (shapeTF - (tan30 * FTSection)));
                    pointsToDraw.Add(sPt6);

                    //extend out for thickness
                    DPoint3d sPt7 = new DPoint3d(sPt1.X + -shapeBF / 2, sPt1.Y + shapeD);
                    pointsToDraw.Add(sPt7);

                    //extend out to edge of bottom flange width
                    DPoint3d sPt8 = new DPoint3d(sPt1.X + shapeBF / 2, sPt1.Y + shapeD);
                    pointsToDraw.Add(sPt8);

                    //move back out the other side
                    DPoint3d sPt9 = new DPoint3d(sPt1.X + shapeBF / 2, sPt1.Y + shapeD - (shapeTF - (tan30 * FTSection)));
                    pointsToDraw.Add(sPt9);

                    //come in taper angle
                    DPoint3d sPt10 = new DPoint3d(sPt1.X + shapeTW / 2, sPt1.Y + shapeD - (shapeTF + (tan30 * FTSection)));
                    pointsToDraw.Add(sPt10);

                    //go back up but for top flange
                    DPoint3d sPt11 = new DPoint3d(sPt1.X + shapeTW / 2, sPt1.Y + shapeTF + (tan30 * FTSection));
                    pointsToDraw.Add(sPt11);

                    //flange thickness out
                    DPoint3d sPt12 = new DPoint3d(sPt1.X + shapeBF / 2, sPt1.Y + shapeTF - (tan30 * FTSection));
                    pointsToDraw.Add(sPt12);

                    //extend to edge of top flange
                    DPoint3d sPt13 = new DPoint3d(sPt1.X + shapeBF / 2, sPt1.Y);
                    pointsToDraw.Add(sPt13);

                    //close shape
                    DPoint3d sPt14 = new DPoint3d(sPt1.X, sPt1.Y);
                    pointsToDraw.Add(sPt14);

                    // sPt14 repeats sPt1, which closes the outline, and then the two offsets are
                    // added. The list ends with 16 entries: indices 0 to 13 are vertices, and 14
                    // and 15 are the offset values.
                    pointsToDraw.Add(halfWebOffset);
                    pointsToDraw.Add(filletOffset);
                    break;
                // Channels: the back of the web is the line at the click X, running D from the
                // click point, and the flange toes are at X + BF. The taper shift on each side of
                // TF is ((BF − TW)/2) / 6; BF = 3 and TW = 0.5 give 1.25 / 6 ≈ 0.208. ptC5 sits
                // halfway along the far flange at exactly D − TF, between ptC4 and ptC6.
                case "5":
                case "6":
                    //C-Sections; MC-Sections
                    DPoint3d ptC1 = new DPoint3d(ptCurX, ptCurY);                       //top left
                    pointsToDraw.Add(ptC1);

                    DPoint3d ptC2 = new DPoint3d(ptC1.X, ptC1.Y + shapeD);              //bottom left
                    pointsToDraw.Add(ptC2);

                    DPoint3d ptC3 = new DPoint3d(ptC2.X + shapeBF, ptC2.Y);             //bottom right
                    pointsToDraw.Add(ptC3);

                    DPoint3d ptC4 = new DPoint3d(ptC1.X + shapeBF, ptC1.Y + shapeD - shapeTF + (tan30 * (shapeBF - shapeTW) / 2));      //bottom web
                    pointsToDraw.Add(ptC4);

                    DPoint3d ptC5 = new DPoint3d(ptC1.X + (shapeBF + shapeTW) / 2, ptC1.Y + (shapeD - shapeTF));//fillet right
                    pointsToDraw.Add(ptC5);

                    DPoint3d ptC6 = new DPoint3d(ptC1.X + shapeTW, ptC1.Y + shapeD - (tan30 * ((shapeBF - shapeTW)/2)) - shapeTF );      //fillet left
                    pointsToDraw.Add(ptC6);

                    DPoint3d ptC7 = new DPoint3d(ptC1.X + shapeTW, ptC1.Y + shapeTF + (tan30 * ((shapeBF - shapeTW) / 2)));
                    pointsToDraw.Add(ptC7);

                    DPoint3d ptC8 = new DPoint3d(ptC1.X + shapeBF, ptC1.Y + shapeTF - (tan30 * ((shapeBF - shapeTW) / 2)));
                    pointsToDraw.Add(ptC8);

                    // ptC9 is the toe on the click side. The outline stops there without repeating
                    // ptC1, and the two offsets that follow bring the list to 11 entries.
                    DPoint3d ptC9 = new DPoint3d(ptC1.X + shapeBF, ptC1.Y);
                    pointsToDraw.Add(ptC9);

                    pointsToDraw.Add(halfWebOffset);
                    pointsToDraw.Add(filletOffset);
                    break;
                // Angles: two closed eight-point outlines that are mirror images about X = click X
                // − T/2, with a gap of T between their backs. With scaled D = 4, B = 3, T = 0.5, K
                // = 1 and a click at (0, 0), the first runs (0,0), (0,4), (0.5,3.5), (0.5,1),
                // (1,0.5), (2.5,0.5), (3,0), (0,0). The second runs (−0.5,0), (−0.5,4), (−1,3.5),
                // (−1,1), (−1.5,0.5), (−3,0.5), (−3.5,0), (−0.5,0).
                case "7":
                    DPoint3d ptL1 = new DPoint3d(ptCurX, ptCurY);
                    pointsToDraw.Add(ptL1);

                    DPoint3d ptL2 = new DPoint3d(ptL1.X, ptL1.Y + shapeD);
                    pointsToDraw.Add(ptL2);

                    DPoint3d ptL3 = new DPoint3d(ptL2.X + shapeT, ptL2.Y - shapeT);
                    pointsToDraw.Add(ptL3);

                    DPoint3d ptL4 = new DPoint3d(ptL3.X, ptL3.Y - (shapeD - shapeK - shapeT));
                    pointsToDraw.Add(ptL4);

                    DPoint3d ptL5 = new DPoint3d(ptL4.X + (shapeK - shapeT), ptL4.Y - (shapeK - shapeT));
                    pointsToDraw.Add(ptL5);

                    DPoint3d ptL6 = new DPoint3d(ptL5.X + (shapeB - shapeK - shapeT), ptL5.Y);
                    pointsToDraw.Add(ptL6);

                    DPoint3d ptL7 = new DPoint3d(ptL6.X + shapeT, ptL6.Y - shapeT);
                    pointsToDraw.Add(ptL7);

                    DPoint3d ptL8 = new DPoint3d(ptL7.X - shapeB, ptL7.Y);
                    pointsToDraw.Add(ptL8);

                    DPoint3d ptL9 = new DPoint3d(ptCurX - shapeT, ptCurY);
                    pointsToDraw.Add(ptL9);

                    DPoint3d ptL10 = new DPoint3d(ptL9.X, ptL9.Y + shapeD);
                    pointsToDraw.Add(ptL10);

                    DPoint3d ptL11 = new DPoint3d(ptL10.X - shapeT, ptL10.Y - shapeT);
                    pointsToDraw.Add(ptL11);

                    DPoint3d ptL12 = new DPoint3d(ptL11.X, ptL11.Y - (shapeD - shapeK - shapeT));
                    pointsToDraw.Add(ptL12);

                    // ptL13 takes its Y from ptL4 rather than ptL12. Both sides step down by the
                    // same amounts, so the two Y values are equal.
                    DPoint3d ptL13 = new DPoint3d(ptL12.X - (shapeK - shapeT), ptL4.Y - (shapeK - shapeT));
                    pointsToDraw.Add(ptL13);

                    DPoint3d ptL14 = new DPoint3d(ptL13.X - (shapeB - shapeK - shapeT), ptL13.Y);
                    pointsToDraw.Add(ptL14);

                    DPoint3d ptL15 = new DPoint3d(ptL14.X - shapeT, ptL14.Y - shapeT);
                    pointsToDraw.Add(ptL15);

                    DPoint3d ptL16 = new DPoint3d(ptL9.X, ptL9.Y);
                    pointsToDraw.Add(ptL16);
                    break;
                // WT and MT: a 12-point tee that closes on the click point, with the web centred
                // on the click X and the flange at the far end, Y + D. With BF = 6, TW = 0.5, K =
                // 1, TF = 0.6, D = 5 and a click at (0, 0), the left side runs (−0.25,0),
                // (−0.25,4), (−0.65,4.4), (−3,4.4), (−3,5). The right side mirrors it back through
                // (0.25,0) to (0,0).
                case "8":
                case "9":
                    DPoint3d ptT1 = new DPoint3d(ptCurX, ptCurY);                       //top left
                    pointsToDraw.Add(ptT1);

                    DPoint3d ptT2 = new DPoint3d(ptT1.X - shapeTW / 2, ptT1.Y);         //top web left
                    pointsToDraw.Add(ptT2);

                    DPoint3d ptT3 = new DPoint3d(ptT2.X, ptT2.Y + (shapeD - shapeK));  //left web
                    pointsToDraw.Add(ptT3);

                    DPoint3d ptT4 = new DPoint3d(ptT3.X - shapeFilletX, ptT3.Y + shapeFilletX);      //fillet left v
                    pointsToDraw.Add(ptT4);

                    DPoint3d ptT5 = new DPoint3d(ptT4.X - shapeFilletY, ptT4.Y);         //fillet left h
                    pointsToDraw.Add(ptT5);

                    DPoint3d ptT6 = new DPoint3d(ptT5.X, ptT5.Y + shapeTF);             //web to bl
                    pointsToDraw.Add(ptT6);

                    DPoint3d ptT7 = new DPoint3d(ptT6.X + shapeBF, ptT6.Y);             //bottom flange
                    pointsToDraw.Add(ptT7);

                    DPoint3d ptT8 = new DPoint3d(ptT7.X, ptT7.Y - shapeTF);             //flange tapered bl
                    pointsToDraw.Add(ptT8);

                    DPoint3d ptT9 = new DPoint3d(ptT8.X - shapeFilletY, ptT8.Y);        //bottom right h
                    pointsToDraw.Add(ptT9);

                    DPoint3d ptT10 = new DPoint3d(ptT9.X - shapeFilletX, ptT9.Y - shapeFilletX);     //bottom right v
                    pointsToDraw.Add(ptT10);

                    DPoint3d ptT11 = new DPoint3d(ptT10.X, ptT10.Y - (shapeD - shapeK));    //web right
                    pointsToDraw.Add(ptT11);

                    DPoint3d ptT12 = new DPoint3d(ptT11.X - shapeTW / 2, ptT11.Y);        //top right h
                    pointsToDraw.Add(ptT12);
                    break;
                // ST: an 11-point tee that closes on the click point. Here the whole web lies left
                // of the click X, from X − TW to X, so the flange is centred on X − TW/2. After a
                // web of length K, each side steps out diagonally by TF, runs out by FilletZ at a
                // 1/6 slope, then steps by TF again. With BF = 6, TW = 0.5, TF = 0.6, K = 1 this
                // gives FilletZ = 1.55, flange ends at X − 3.25 and X + 2.75, and the far edge at
                // Y ≈ 2.458.
                case "10":
                    DPoint3d ptST1 = new DPoint3d(ptCurX, ptCurY);
                    pointsToDraw.Add(ptST1);

                    DPoint3d ptST2 = new DPoint3d(ptST1.X - shapeTW, ptST1.Y);
                    pointsToDraw.Add(ptST2);

                    DPoint3d ptST3 = new DPoint3d(ptST2.X, ptST2.Y + shapeK);
                    pointsToDraw.Add(ptST3);

                    DPoint3d ptST4 = new DPoint3d(ptST3.X - shapeTF, ptST3.Y + shapeTF);
                    pointsToDraw.Add(ptST4);

                    DPoint3d ptST5 = new DPoint3d(ptST4.X - shapeFilletZ, ptST4.Y + shapeFilletZ * tan30);
                    pointsToDraw.Add(ptST5);

                    DPoint3d ptST6 = new DPoint3d(ptST5.X - shapeTF, ptST5.Y + shapeTF);
                    pointsToDraw.Add(ptST6);

                    DPoint3d ptST7 = new DPoint3d(ptST6.X + shapeBF, ptST6.Y);
                    pointsToDraw.Add(ptST7);

                    DPoint3d ptST8 = new DPoint3d(ptST7.X - shapeTF, ptST7.Y - shapeTF);
                    pointsToDraw.Add(ptST8);

                    DPoint3d ptST9 = new DPoint3d(ptST8.X - shapeFilletZ, ptST8.Y - shapeFilletZ * tan30);
                    pointsToDraw.Add(ptST9);

                    DPoint3d ptST10 = new DPoint3d(ptST9.X - shapeTF, ptST9.Y - shapeTF);
                    pointsToDraw.Add(ptST10);

                    DPoint3d ptST11 = new DPoint3d(ptST10.X, ptST10.Y -  shapeK);
                    pointsToDraw.Add(ptST11);
                    break;
                // Pipes: five points built from OD about the click point, then five built from ID.
                // The inner ring starts (OD − ID)/2 from the click Y and ends on its own start. OD
                // = 4 and ID = 3 with a click at (0, 0) give (0,0.5), (−1.5,2), (0,3.5), (1.5,2),
                // (0,0.5).
                case "12":
                case "13":
                case "14":
                    DPoint3d ptP1 = new DPoint3d(ptCurX, ptCurY);
                    pointsToDraw.Add(ptP1);

                    DPoint3d ptP2 = new DPoint3d(ptP1.X - shapeOD / 2, ptP1.Y + shapeOD / 2);
                    pointsToDraw.Add(ptP2);

                    DPoint3d ptP3 = new DPoint3d(ptP2.X + shapeOD / 2, ptP1.Y + shapeOD / 2);
                    pointsToDraw.Add(ptP3);

                    DPoint3d ptP4 = new DPoint3d(ptP3.X + shapeOD / 2, ptP1.Y - shapeOD / 2);
                    pointsToDraw.Add(ptP4);

                    DPoint3d ptP5 = new DPoint3d(ptP4.X - shapeOD / 2, ptP1.Y - shapeOD / 2);
                    pointsToDraw.Add(ptP5);

                    DPoint3d ptP6 = new DPoint3d(ptCurX, ptCurY + (shapeOD / 2 - shapeID / 2));
                    pointsToDraw.Add(ptP6);

                    DPoint3d ptP7 = new DPoint3d(ptP6.X - shapeID / 2, ptP6.Y + shapeID / 2);
                    pointsToDraw.Add(ptP7);

                    DPoint3d ptP8 = new DPoint3d(ptP7.X + shapeID / 2, ptP7.Y + shapeID / 2);
                    pointsToDraw.Add(ptP8);

                    DPoint3d ptP9 = new DPoint3d(ptP8.X + shapeID / 2, ptP8.Y - shapeID / 2);
                    pointsToDraw.Add(ptP9);

                    DPoint3d ptP10 = new DPoint3d(ptP9.X - shapeID / 2, ptP9.Y - shapeID / 2);
                    pointsToDraw.Add(ptP10);
                    break;
                // Square and rectangular tubes: an outer and an inner closed outline, both centred
                // on the click X. The outer is B by HT with its corners cut by 2T diagonals; the
                // inner is inset by T, (B − 2T) by (HT − 2T), with its corners cut by T. With B =
                // 4, HT = 6, T = 0.25 at (0, 0), the outer runs (0,0), (−1.5,0), (−2,0.5),
                // (−2,5.5), (−1.5,6) and round to (0,0).
                case "15":
                    DPoint3d ptHSSS1 = new DPoint3d(ptCurX, ptCurY);
                    pointsToDraw.Add(ptHSSS1);

                    DPoint3d ptHSSS2 = new DPoint3d(ptHSSS1.X - (shapeB - shapeT * 4) / 2, ptHSSS1.Y);
                    pointsToDraw.Add(ptHSSS2);

                    DPoint3d ptHSSS3 = new DPoint3d(ptHSSS2.X - shapeT * 2, ptHSSS2.Y + shapeT * 2);
                    pointsToDraw.Add(ptHSSS3);

                    DPoint3d ptHSSS4 = new DPoint3d(ptHSSS3.X, ptHSSS3.Y + (shapeHT - shapeT * 4));
                    pointsToDraw.Add(ptHSSS4);

                    DPoint3d ptHSSS5 = new DPoint3d(ptHSSS4.X + shapeT * 2, ptHSSS4.Y + shapeT * 2);
                    pointsToDraw.Add(ptHSSS5);

                    DPoint3d ptHSSS6 = new DPoint3d(ptHSSS5.X + (shapeB - shapeT * 4), ptHSSS5.Y);
                    pointsToDraw.Add(ptHSSS6);

                    DPoint3d ptHSSS7 = new DPoint3d(ptHSSS6.X + shapeT * 2, ptHSSS6.Y - shapeT * 2);
                    pointsToDraw.Add(ptHSSS7);

                    DPoint3d ptHSSS8 = new DPoint3d(ptHSSS7.X, ptHSSS7.Y - (shapeHT - shapeT * 4));
                    pointsToDraw.Add(ptHSSS8);

                    DPoint3d ptHSSS9 = new DPoint3d(ptHSSS8.X - shapeT * 2, ptHSSS8.Y - shapeT * 2);
                    pointsToDraw.Add(ptHSSS9);

                    DPoint3d ptHSSS10 = new DPoint3d(ptHSSS9.X - (shapeB - shapeT * 4) / 2, ptHSSS9.Y);
                    pointsToDraw.Add(ptHSSS10);

                    //inner
                    DPoint3d ptHSSS11 = new DPoint3d(ptCurX, ptCurY + shapeT);
                    pointsToDraw.Add(ptHSSS11);

                    // The inner loop starts at (X, Y + T) on the inner face of the near wall, and
                    // this point lies (B − 4T)/2 to its left. With the numbers above the inner
                    // loop runs (0,0.25), (−1.5,0.25), (−1.75,0.5), (−1.75,5.5), (−1.5,5.75) and
                    // round to (0,0.25).
                    DPoint3d ptHSSS12 = new DPoint3d(ptHSSS11.X - ((shapeB - shapeT * 2)/2 - shapeT), ptHSSS11.Y);
                    pointsToDraw.Add(ptHSSS12);

                    DPoint3d ptHSSS13 = new DPoint3d(ptHSSS12.X - shapeT, ptHSSS12.Y + shapeT);
                    pointsToDraw.Add(ptHSSS13);

                    DPoint3d ptHSSS14 = new DPoint3d(ptHSSS13.X, ptHSSS13.Y + (shapeHT - shapeT * 2 - shapeT * 2));
                    pointsToDraw.Add(ptHSSS14);

                    DPoint3d ptHSSS15 = new DPoint3d(ptHSSS14.X + shapeT, ptHSSS14.Y + shapeT);
                    pointsToDraw.Add(ptHSSS15);

                    DPoint3d ptHSSS16 = new DPoint3d(ptHSSS15.X + (shapeB - shapeT * 2 - shapeT * 2), ptHSSS15.Y);
                    pointsToDraw.Add(ptHSSS16);

                    DPoint3d ptHSSS17 = new DPoint3d(ptHSSS16.X + shapeT, ptHSSS16.Y - shapeT);
                    pointsToDraw.Add(ptHSSS17);

                    DPoint3d ptHSSS18 = new DPoint3d(ptHSSS17.X, ptHSSS17.Y - (shapeHT - shapeT * 2 - shapeT * 2));
                    pointsToDraw.Add(ptHSSS18);

                    DPoint3d ptHSSS19 = new DPoint3d(ptHSSS18.X - shapeT, ptHSSS18.Y - shapeT);
                    pointsToDraw.Add(ptHSSS19);

                    DPoint3d ptHSSS20 = new DPoint3d(ptHSSS19.X - ((shapeB - shapeT * 2) / 2 - shapeT), ptHSSS19.Y);
                    pointsToDraw.Add(ptHSSS20);
                    break;
                // Round tubes: four quadrant points and a return on a circle of diameter OD, then
                // the same on a circle of diameter OD − 2TW that starts TW from the click point,
                // so both circles share the centre (X, Y + OD/2). OD = 6 and TW = 0.5 give an
                // outer (0,0), (−3,3), (0,6), (3,3), (0,0) and an inner (0,0.5), (−2.5,3),
                // (0,5.5), (2.5,3), (0,0.5).
                case "16":                                                      //HSSR-Sections
                    DPoint3d ptHSSR1 = new DPoint3d(ptCurX, ptCurY);
                    pointsToDraw.Add(ptHSSR1);

                    DPoint3d ptHSSR2 = new DPoint3d(ptHSSR1.X - shapeOD / 2, ptHSSR1.Y + shapeOD / 2);
                    pointsToDraw.Add(ptHSSR2);

                    DPoint3d ptHSSR3 = new DPoint3d(ptHSSR2.X + shapeOD / 2, ptHSSR2.Y + shapeOD / 2);
                    pointsToDraw.Add(ptHSSR3);

                    DPoint3d ptHSSR4 = new DPoint3d(ptHSSR3.X + shapeOD / 2, ptHSSR3.Y - shapeOD / 2);
                    pointsToDraw.Add(ptHSSR4);

                    DPoint3d ptHSSR5 = new DPoint3d(ptHSSR4.X - shapeOD / 2, ptHSSR4.Y - shapeOD / 2);
                    pointsToDraw.Add(ptHSSR5);

                    double ODsmallerxTW = shapeOD - shapeTW * 2;

                    DPoint3d ptHSSR6 = new DPoint3d(ptCurX, ptCurY + shapeTW);
                    pointsToDraw.Add(ptHSSR6);

                    DPoint3d ptHSSR7 = new DPoint3d(ptHSSR6.X - ODsmallerxTW / 2, ptHSSR6.Y + ODsmallerxTW / 2);
                    pointsToDraw.Add(ptHSSR7);

                    DPoint3d ptHSSR8 = new DPoint3d(ptHSSR7.X + ODsmallerxTW / 2, ptHSSR7.Y + ODsmallerxTW / 2);
                    pointsToDraw.Add(ptHSSR8);

                    DPoint3d ptHSSR9 = new DPoint3d(ptHSSR8.X + ODsmallerxTW / 2, ptHSSR8.Y - ODsmallerxTW / 2);
                    pointsToDraw.Add(ptHSSR9);

                    DPoint3d ptHSSR10 = new DPoint3d(ptHSSR9.X - ODsmallerxTW / 2, ptHSSR9.Y - ODsmallerxTW / 2);
                    pointsToDraw.Add(ptHSSR10);
                    break;
            }
            // Each call builds and returns a new list, so a caller can keep or change it without
            // affecting later calls.
            return pointsToDraw;
        }
    }
}
