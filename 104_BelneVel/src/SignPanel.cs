/*
 * A bindable sign panel model that raises PropertyChanged. Setting PanelName looks up the matching
 * definition in PeltelinSigns.appSettings.panelDefs by Application, PanelClass and the new name,
 * fills in block, library and description, clears the size and extents, and passes the panel to
 * PlacementGuide.SetFields. Setting PanelSize parses text such as 2'6"x3' into inches for Width,
 * Height and Bottom, which Area turns into square feet. The constructor creates six text fields
 * and six used flags, and Copy and ClearFields depend on that count.
 */
using System;
using System.Collections.ObjectModel;
using System.Linq;
using System.Text;
using System.ComponentModel;
using System.Runtime.CompilerServices;

using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace SignsCommon
{
    public partial class SignPanel : INotifyPropertyChanged
    {
        private Extents3d blockExtents;

        /// <summary>
        /// Neither BlockExtents nor BlockPlacementPoint raises PropertyChanged, so bound views do
        /// not see changes to them.
        /// </summary>
        public Extents3d BlockExtents
        {
            get { return blockExtents; }
            set => blockExtents = value;
        }
        private Point3d blockPlacementPoint;

        public Point3d BlockPlacementPoint
        {
            get { return blockPlacementPoint; }
            set => blockPlacementPoint = value;
        }

        /// <summary>
        /// Private backing for PI; the PI setter notifies even when the same object is assigned
        /// again.
        /// </summary>
        Common.PayItem pi { get; set; }
        public Common.PayItem PI
        {
            get
            {
                return pi;
            }
            set
            {
                pi = value;
                NotifyPropertyChanged();
            }
        }

        string panelName = string.Empty;
        public string PanelName
        {
            get
            {
                return panelName;
            }
            set
            {
                try
                {
                    // Assigning the current name returns early, so size and extents survive a
                    // repeated assignment.
                    if (panelName == value)
                        return;

                    panelName = value;
                    // The lookup uses the Application and PanelClass already set, so set those
                    // first; PanelName here already returns the new value.
                    if (PeltelinSigns.appSettings.panelDefs.Any(a => a.App == Application && a.ClassName == PanelClass && a.PanelName == PanelName))
                    {
                        // When several definitions match, the first one in the list wins.
                        var pd = PeltelinSigns.appSettings.panelDefs.First(a => a.App == Application && a.ClassName == PanelClass && a.PanelName == PanelName);
                        blockName = pd.PanelBlock;
                        blockLibrary = pd.ClassLibrary;
                        panelDescription = pd.PanelDesc;
                        // For example, name "A" with description "B" gives "A [B]".
                        panelNameDesc = panelName + " [" + panelDescription + "]";
                    }
                    else
                    {
                        // With no match, all block data is cleared so the previous panel's block
                        // does not linger.
                        blockName = string.Empty;
                        blockLibrary = string.Empty;
                        panelDescription = string.Empty;
                        panelNameDesc = string.Empty;
                    }
                    // Only the text and extents are reset; width, height and bottom keep their old
                    // numbers until PanelSize is set again, and no Area event fires.
                    panelSize = string.Empty;
                    blockExtents = new Extents3d(new Point3d(0, 0, 0), new Point3d(0, 0, 0));
                    PlacementGuide.SetFields(this);
                    // Only PanelName is announced; BlockName, PanelDescription and PanelNameDesc
                    // change silently.
                    NotifyPropertyChanged();
                }
                catch (Exception e)
                {
                    // Errors are logged and swallowed, and panelName may already hold the new
                    // value.
                    Common.LogUtility.Log("SignPanel - PanelName: " + e.Message);
                }
            }
        }

        /// <summary>
        /// Field-by-field copy. PI, the pay item strings, rotation, units and panelNameDesc
        /// are not copied and stay at their defaults. A new field must be added here to be copied.
        /// </summary>
        internal SignPanel Copy()
        {
            try
            {
                // The new panel's constructor creates six entries in each collection, which the
                // loop below overwrites in place, so the copy does not share collections with this
                // panel.
                SignPanel copy = new SignPanel();
                copy.front = front;
                copy.assemblyName = assemblyName;
                copy.blockLibrary = blockLibrary;
                copy.blockName = blockName;
                copy.panelDescription = panelDescription;
                copy.blockExtents = blockExtents;
                copy.blockPlacementPoint = blockPlacementPoint;
                copy.row = row;
                copy.column = column;
                copy.width = width;
                copy.height = height;
                copy.bottom = bottom;
                copy.application = application;
                copy.panelClass = panelClass;
                copy.panelName = panelName;
                copy.panelSize = panelSize;
                copy.state = state;
                // Both collections here need at least six entries, as the constructor creates.
                for (int k = 0; k < 6; k++)
                {
                    copy.fields[k] = fields[k];
                    copy.fieldsUsed[k] = fieldsUsed[k];
                }
                return copy;
            }
            catch (Exception e)
            {
                Common.LogUtility.Log("SignPanel - Copy: " + e.Message);
            }
            // Callers get null when copying fails.
            return null;
        }
        /// <summary>
        /// Front defaults to true, so a new panel reports Location "F(0,0)".
        /// </summary>
        bool front = true;
        public bool Front
        {
            get
            {
                return front;
            }
            set
            {
                front = value;
            }
        }

        /// <summary>
        /// AssemblyName, BlockLibrary, BlockName and PanelDescription store values without
        /// notifying.
        /// </summary>
        string assemblyName = string.Empty;
        public string AssemblyName
        {
            get
            {
                return assemblyName;
            }
            set
            {
                assemblyName = value;
            }
        }

        string blockLibrary = string.Empty;
        public string BlockLibrary
        {
            get
            {
                return blockLibrary;
            }
            set
            {
                blockLibrary = value;
            }
        }
 
        string blockName = string.Empty;
        public string BlockName
        {
            get
            {
                return blockName;
            }
            set
            {
                blockName = value;
            }
        }

        string panelDescription = string.Empty;
        public string PanelDescription
        {
            get
            {
                return panelDescription;
            }
            set
            {
                panelDescription = value;
            }
        }
        /// <summary>
        /// ClearFields and Copy index 0 to 5, so any collection assigned through Fields or
        /// FieldsUsed needs at least six entries.
        /// </summary>
        ObservableCollection<string> fields = new ObservableCollection<string>();
        public ObservableCollection<string> Fields
        {
            get
            {
                return fields;
            }
            set
            {
                fields = value;
            }
        }
        ObservableCollection<bool> fieldsUsed = new ObservableCollection<bool>();
        public ObservableCollection<bool> FieldsUsed
        {
            get
            {
                return fieldsUsed;
            }
            set
            {
                fieldsUsed = value;
            }
        }
        int row = 0;
        int column = 0;
        /// <summary>
        /// Written as side letter plus row and column; front false, row 2, column 3 gives "B(2,3)".
        /// </summary>
        public string Location
        {
            get
            {
                string l = front ? "F" : "B";
                l = l + "(" + row.ToString() + "," + column.ToString() + ")";
                return l;
            }
            set
            {
                try
                {
                    string v = value;
                    char[] delimiterChars = { '(', ',', ')' };
                    // Text containing no parenthesis and no comma is ignored, and the location is
                    // unchanged.
                    if (v.IndexOfAny(delimiterChars) < 0)
                        return;
                    // Any first character other than 'F' means the back side.
                    if (v[0] == 'F')
                        front = true;
                    else
                        front = false;
                    // Skips the side letter and the opening parenthesis. Tracing "B(2,13)":
                    // "2,13)" gives row 2, then "13)" gives column 13.
                    v = v.Substring(2);
                    int i = v.IndexOf(",");
                    // Bad numbers such as "F(a,1)" throw here. Front, and possibly row, are
                    // already changed before the exception is caught.
                    row = int.Parse(v.Substring(0, i));
                    v = v.Substring(i + 1);
                    i = v.IndexOf(")");
                    column = int.Parse(v.Substring(0, i));
                    // Only Location is announced; views bound to Row or Column are not told.
                    NotifyPropertyChanged();
                }
                catch (System.Exception ex)
                {
                    // Errors go to the console rather than to the log that PanelName uses.
                    System.Console.WriteLine("SignPanel - Location: " + ex.Message);
                }
            }
        }
        /// <summary>
        /// Row and Column announce only their own names, so a view bound to Location is not
        /// refreshed.
        /// </summary>
        public int Row
        {
            get
            {
                return row;
            }
            set
            {
                row = value;
                NotifyPropertyChanged();
            }
        }
        public int Column
        {
            get
            {
                return column;
            }
            set
            {
                column = value;
                NotifyPropertyChanged();
            }
        }
        /// <summary>
        /// These defaults take part in the PanelName lookup when they are not changed first.
        /// </summary>
        string application = "Conventional";
        public string Application
        {
            get
            {
                return application;
            }
            set
            {
                application = value;
                NotifyPropertyChanged();
            }
        }
        string panelClass = "Regulatory(R)";
        public string PanelClass
        {
            get
            {
                return panelClass;
            }
            set
            {
                panelClass = value;
                NotifyPropertyChanged();
            }
        }

        /// <summary>
        /// Normally filled by the PanelName setter as "name [description]"; setting it directly
        /// only notifies.
        /// </summary>
        string panelNameDesc = string.Empty;
        public string PanelNameDesc
        {
            get
            {
                return panelNameDesc;
            }
            set
            {
                panelNameDesc = value;
                NotifyPropertyChanged();
            }
        }
        /// <summary>
        /// Width, Height and Bottom are inches, normally computed by PanelSize; their setters
        /// neither notify nor update PanelSize or Area.
        /// </summary>
        int width = 0;
        public int Width
        {
            get
            {
                return width;
            }
            set
            {
                width = value;
            }
        }
        int height = 0;
        public int Height
        {
            get
            {
                return height;
            }
            set
            {
                height = value;
            }
        }
        int bottom = 0;
        public int Bottom
        {
            get
            {
                return bottom;
            }
            set
            {
                bottom = value;
            }
        }
        string panelSize = string.Empty;
        public string PanelSize
        {
            get
            {
                return panelSize;
            }
            set
            {
                try
                {
                    // Null makes Contains throw, and the outer catch logs it.
                    if (panelSize == value)
                        return;
                    bool xonly = !value.Contains("x");
                    // Only digits, lowercase x and the foot and inch marks are kept. "24X30" has
                    // no lowercase x, so it becomes "2430", a width-only size that is later capped
                    // to 999.
                    string p = new string(value.Where(c => char.IsDigit(c) || c == 'x' || c == '"' || c == '\'')
                                 .ToArray());
                    // Without an x, the text is a width alone, and it is rejected if nothing
                    // survives filtering. With x, there must be one or two, and the first may not
                    // be the first or last character. Failing that zeroes all three dimensions and
                    // returns without storing the text or notifying.
                    if (xonly)
                    {
                        if (p.Length == 0)
                            return;
                    }
                    else if (!((p.Count(c => c == 'x') == 1 || p.Count(c => c == 'x') == 2) &&
                        p.IndexOf('x') != 0 && p.IndexOf('x') != p.Length - 1))
                    {
                        width = 0;
                        height = 0;
                        bottom = 0;
                        return;
                    }
                    try
                    {
                        StringBuilder sb = new StringBuilder();
                        int feet = 0;
                        int inches = 0;
                        int feet2 = 0;
                        int inches2 = 0;
                        int feet3 = 0;
                        int inches3 = 0;
                        // numx counts the x separators seen: 0 fills width, 1 height, 2 bottom.
                        int numx = 0;

                        // Digits collect in sb until a mark or an x ends the number.
                        foreach (char c in p)
                        {
                            if (char.IsDigit(c))
                            {
                                sb.Append(c);
                                continue;
                            }
                            // A mark with no digits before it makes int.Parse fail, and the inner
                            // catch zeroes everything.
                            if (c == '\'')
                            {
                                if (numx == 0)
                                    feet = int.Parse(sb.ToString());
                                else if (numx == 1)
                                    feet2 = int.Parse(sb.ToString());
                                else
                                    feet3 = int.Parse(sb.ToString());
                            }
                            else if (c == '\"')
                            {
                                if (numx == 0)
                                    inches = int.Parse(sb.ToString());
                                else if (numx == 1)
                                    inches2 = int.Parse(sb.ToString());
                                else
                                    inches3 = int.Parse(sb.ToString());
                            }
                            else if (c == 'x')
                            {
                                // Bare digits before an x are inches; inches is normally still 0,
                                // so "2'6x3" gives int.Parse("0"+"6") = 6.
                                if (sb.Length > 0)
                                {
                                    if (numx == 0)
                                        inches = int.Parse(inches.ToString() + sb.ToString());
                                    else if (numx == 1)
                                        inches2 = int.Parse(inches2.ToString() + sb.ToString());
                                    else
                                        inches3 = int.Parse(inches3.ToString() + sb.ToString());
                                }
                                numx++;
                            }
                            // Every non-digit character clears sb, so each number belongs to
                            // exactly one mark.
                            sb.Clear();
                        }
                        // Trailing bare digits are inches of the last dimension, so "30x24" gives
                        // width 30 and height 24.
                        if (sb.Length > 0)
                        {
                            if (numx == 0)
                                inches = int.Parse(inches.ToString() + sb.ToString());
                            else if (numx == 1)
                                inches2 = int.Parse(inches2.ToString() + sb.ToString());
                            else
                                inches3 = int.Parse(inches3.ToString() + sb.ToString());
                        }
                        // Each dimension is capped at 999 inches: 90' is 1080, so it becomes 0
                        // feet and 999 inches.
                        if (((feet * 12) + inches) > 999)
                        {
                            feet = 0;
                            inches = 999;
                        }
                        if (((feet2 * 12) + inches2) > 999)
                        {
                            feet2 = 0;
                            inches2 = 999;
                        }
                        if (((feet3 * 12) + inches3) > 999)
                        {
                            feet3 = 0;
                            inches3 = 999;
                        }

                        // Tracing 2'6"x3': feet 2 and inches 6 give width 30, feet2 3 gives height
                        // 36, and bottom is 0.
                        width = (feet * 12) + inches;
                        height = (feet2 * 12) + inches2;
                        bottom = (feet3 * 12) + inches3;
                    }
                    catch
                    {
                        // Unlike a failed format check, a parse failure still stores the text and
                        // raises events, with all dimensions zero.
                        width = 0;
                        height = 0;
                        bottom = 0;
                    }
                    panelSize = value;
                    NotifyPropertyChanged();
                    // Area is derived from width, height and bottom, so it is announced with the
                    // size.
                    NotifyPropertyChanged("Area");
                }
                catch (System.Exception ex)
                {
                    // Only the outer catch reports, and to the console.
                    System.Console.WriteLine("SignPanel - PanelSize: " + ex.Message);
                }
            }
        }
        string state = string.Empty;
        public string State
        {
            get
            {
                return state;
            }
            set
            {
                state = value;
                NotifyPropertyChanged();
            }
        }

        string payitem = string.Empty;
        public string PayItem
        {
            get
            {
                return payitem;
            }
            set
            {
                payitem = value;
                NotifyPropertyChanged();
            }
        }

        string payname = string.Empty;
        public string PayName
        {
            get
            {
                return payname;
            }
            set
            {
                payname = value;
                NotifyPropertyChanged();
            }
        }

        string panelonlypayitem = string.Empty;
        public string PanelOnlyPayItem
        {
            get
            {
                return panelonlypayitem;
            }
            set
            {
                panelonlypayitem = value;
                NotifyPropertyChanged();
            }
        }

        double panelRotation = 0.0;
        public double PanelRotation
        {
            get
            {
                return panelRotation;
            }
            set
            {
                panelRotation = value;
                NotifyPropertyChanged();
            }
        }

        string units = string.Empty;
        public string Units
        {
            get { return units; }
            set { 
                units = value;
                NotifyPropertyChanged();
            }
        }
        public double Area
        {
            get
            {
                // Matched on the exact description "[Stop]", which PanelName fills. The shape is a
                // width by width square with four corner triangles removed. For width 30: 900 -
                // 154.4 = 745.6, giving 5.18 sq ft. The local named front hides the field of that
                // name here.
                if (PanelDescription == "[Stop]")
                {
                    //custom area formula for octagons

                    var front = this.width * (Math.Sqrt(2.0) - 1.0);
                    // front here is the octagon's edge length, and side is the leg of each corner
                    // triangle.
                    var side = front / Math.Sqrt(2.0);
                    var sss = 0.5 * side * side;
                    var area = this.width * this.width;
                    var finalarea = area - (4.0 * sss);
                    return finalarea / 144.0;
                }
                else if (width != 0 && height == 0 && bottom == 0)
                {
                    //round sign area = pi*r^2
                    return (Math.PI * Width * Width / 4.0) / 144.0;
                }
                else
                {
                    // With all three dimensions set, equal values use the equilateral formula; for
                    // example, 36, 36, 36 gives 561.2 / 144 ≈ 3.90. Unequal values use half of
                    // width times height; for example, 36, 24, 10 gives 432 / 144 = 3.0.
                    if (width != 0 && height != 0 && bottom != 0)
                    {
                        if (width == height && width == bottom)
                        {
                            //equilateral triangle = sqrt(3)/4 * base * height
                            return (0.25 * Math.Sqrt(3.0) * Width * Height) / 144.0;
                        }
                        else
                        {
                            //right angle triangle 1/2 * width * height
                            return (0.5 * Width * Height) / 144.0;
                        }
                    }
                }
                // Rectangle and fallback case: 30 by 24 gives 5.0 sq ft, and a zero width gives 0.
                return (Width * Height) / 144.0;
            }
        }

        /// <summary>
        /// Resets contents without changing the count of six; each indexed assignment raises the
        /// collection's own replace event.
        /// </summary>
        public void ClearFields()
        {
            for(int i =0; i < 6; i++)
            {
                fields[i] = string.Empty;
                fieldsUsed[i] = false;
            }
        }
        /// <summary>
        /// Builds the six field slots that ClearFields and Copy index.
        /// </summary>
        public SignPanel()
        {
            for(int i = 0; i < 6; i++)
            {
                fields.Add(string.Empty);
                fieldsUsed.Add(false);
            }
        }
        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// CallerMemberName supplies the calling property's name, so setters pass nothing and
        /// PanelSize passes "Area" explicitly.
        /// </summary>
        private void NotifyPropertyChanged([CallerMemberName] string propertyName = "")
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
