using System.Collections.Generic;
using System.Linq;
using ClosedXML.Excel;

namespace PELTELIN.CADD.RebarData
{
    /// <summary>
    /// Reads the "Rebar Output" workbook 163_Rebar writes (Report › XLSX): sheet "RebarData", 34 columns a row, and in
    /// column 35 a tell of what the row is: "unit" (structure title), "subunit" (a "LOCATION ..." line, or a comment
    /// line), "row" (a bar), "Vary1|sets" and "Vary2" (the two rows of a varied bar: the first with the smaller legs,
    /// the second with the length and the larger legs). Rows without a tell (the column headers) are skipped.
    /// </summary>
    public static class Rebars
    {
        public static List<UnitData> GetRebarData(string fileName)
        {
            List<UnitData> units = new List<UnitData>();
            using (XLWorkbook workbook = new XLWorkbook(fileName))
            {
                IXLWorksheet sheet = workbook.Worksheet("RebarData");
                UnitData unit = null;
                SubunitData subunit = null;
                RowData vary = null;
                int lastRow = sheet.LastRowUsed()?.RowNumber() ?? 0;
                for (int r = 1; r <= lastRow; r++)
                {
                    IXLRow row = sheet.Row(r);
                    string tell = row.Cell(35).GetString();
                    if (tell == "unit")
                    {
                        unit = new UnitData { UnitName = row.Cell(1).GetString() };
                        units.Add(unit);
                        subunit = null;
                    }
                    else if (tell == "subunit")
                    {
                        string text = row.Cell(1).GetString();
                        if (text.StartsWith("LOCATION ") || subunit == null)
                        {
                            subunit = new SubunitData { SubUnitName = text };
                            unit?.subunitData.Add(subunit);
                        }
                        else
                        {
                            subunit.rowData.Add(new RowData { Comment = text });
                        }
                    }
                    else if (tell == "row" || tell.StartsWith("Vary1"))
                    {
                        RowData data = ReadRow(row);
                        subunit?.rowData.Add(data);
                        vary = null;
                        if (tell.StartsWith("Vary1"))
                        {
                            vary = data;
                            data.VaryrowData.BThirtyfive = tell.Contains("|") ? tell.Split('|')[1] : "";
                        }
                    }
                    else if (tell == "Vary2" && vary != null)
                    {
                        string[] values = Enumerable.Range(1, 34).Select(c => row.Cell(c).GetString()).ToArray();
                        vary.VaryrowData.SetColumns(values);
                        vary = null;
                    }
                }
            }
            return units;
        }

        private static RowData ReadRow(IXLRow row)
        {
            RowData data = new RowData();
            data.SetColumns(Enumerable.Range(1, 34).Select(c => row.Cell(c).GetString()).ToArray());
            return data;
        }
    }

    /// <summary>A structure: its title and its units.</summary>
    public class UnitData
    {
        public string UnitName { get; set; } = "";
        public List<SubunitData> subunitData { get; } = new List<SubunitData>();
    }

    /// <summary>A unit ("LOCATION ... NO. REQUIRED = n") and its bar rows.</summary>
    public class SubunitData
    {
        public string SubUnitName { get; set; } = "";
        public List<RowData> rowData { get; } = new List<RowData>();
    }

    /// <summary>
    /// One bar row: columns 1 to 34 (mark, length feet/inches, number, type, styles A and G, then feet, inches and
    /// fraction of B, C, D, E, F, H, J, K, then N and O), or a comment. A varied bar carries its second row in
    /// VaryrowData; for any other row VaryrowData's values are empty.
    /// </summary>
    public class RowData
    {
        public string Comment { get; set; } = string.Empty;
        public VaryrowData VaryrowData { get; } = new VaryrowData();
        public string One, Two, Three, Four, Five, Six, Seven, Eight, Nine, Ten, Eleven, Twelve, Thirteen, Fourteen,
            Fifteen, Sixteen, Seventeen, Eighteen, Nineteen, Twenty, Twentyone, Twentytwo, Twentythree, Twentyfour,
            Twentyfive, Twentysix, Twentyseven, Twentyeight, Twentynine, Thirty, Thirtyone, Thirtytwo, Thirtythree,
            Thirtyfour;

        public RowData()
        {
            SetColumns(new string[34]);
        }

        internal void SetColumns(string[] v)
        {
            v = v.Select(s => s ?? "").ToArray();
            One = v[0]; Two = v[1]; Three = v[2]; Four = v[3]; Five = v[4]; Six = v[5]; Seven = v[6]; Eight = v[7];
            Nine = v[8]; Ten = v[9]; Eleven = v[10]; Twelve = v[11]; Thirteen = v[12]; Fourteen = v[13];
            Fifteen = v[14]; Sixteen = v[15]; Seventeen = v[16]; Eighteen = v[17]; Nineteen = v[18]; Twenty = v[19];
            Twentyone = v[20]; Twentytwo = v[21]; Twentythree = v[22]; Twentyfour = v[23]; Twentyfive = v[24];
            Twentysix = v[25]; Twentyseven = v[26]; Twentyeight = v[27]; Twentynine = v[28]; Thirty = v[29];
            Thirtyone = v[30]; Thirtytwo = v[31]; Thirtythree = v[32]; Thirtyfour = v[33];
        }
    }

    /// <summary>The second row of a varied bar (columns 3 to 34), and in BThirtyfive its number of sets.</summary>
    public class VaryrowData
    {
        public string BThree = "", BFour = "", BNine = "", BTen = "", BEleven = "", BTwelve = "", BThirteen = "",
            BFourteen = "", BFifteen = "", BSixteen = "", BSeventeen = "", BEighteen = "", BNineteen = "", BTwenty = "",
            BTwentyone = "", BTwentytwo = "", BTwentythree = "", BTwentyfour = "", BTwentyfive = "", BTwentysix = "",
            BTwentyseven = "", BTwentyeight = "", BTwentynine = "", BThirty = "", BThirtyone = "", BThirtytwo = "",
            BThirtythree = "", BThirtyfour = "", BThirtyfive = "";

        internal void SetColumns(string[] v)
        {
            BThree = v[2]; BFour = v[3]; BNine = v[8]; BTen = v[9]; BEleven = v[10]; BTwelve = v[11];
            BThirteen = v[12]; BFourteen = v[13]; BFifteen = v[14]; BSixteen = v[15]; BSeventeen = v[16];
            BEighteen = v[17]; BNineteen = v[18]; BTwenty = v[19]; BTwentyone = v[20]; BTwentytwo = v[21];
            BTwentythree = v[22]; BTwentyfour = v[23]; BTwentyfive = v[24]; BTwentysix = v[25]; BTwentyseven = v[26];
            BTwentyeight = v[27]; BTwentynine = v[28]; BThirty = v[29]; BThirtyone = v[30]; BThirtytwo = v[31];
            BThirtythree = v[32]; BThirtyfour = v[33];
        }
    }
}
