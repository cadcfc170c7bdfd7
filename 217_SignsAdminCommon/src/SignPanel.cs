/*
 * Models one sign panel of a MicroStation sign assembly: its side and grid position, its
 * application, class and panel name, its size text and six text field slots, raising
 * PropertyChanged for most values a bound view edits. Setting PanelName looks the panel up in the
 * settings' panel definitions to fill in its block, library and description, then calls SetFields,
 * which reads the block's cell to mark which field slots exist. Setting PanelSize parses a
 * feet-and-inches size into Width and Height in inches, from which Area follows. Application and
 * PanelClass must be set before PanelName because the lookup reads them.
 */
using System;
using System.Collections.ObjectModel;
using System.Text;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Linq;
using Bentley.Interop.MicroStationDGN;
using System.IO;

namespace SignsAdminCommon
{
    public class SignPanel : INotifyPropertyChanged
    {
        #region Panel definition parameters
        /// <summary>
        /// Collaborators given to the constructor and handed unchanged to every copy made by Copy;
        /// SetFields reads folders from sdp and uses oMSApp as its MicroStation session.
        /// </summary>
        private SignDefaultProperties sdp { get; set; }
        private AppLogger applgr { get; set; }
        private ApplicationSettings m_appSettings { get; set; }
        private Bentley.Interop.MicroStationDGN.Application oMSApp { get; set; }
        #endregion

        #region Panel Structure parameters
        private Bentley.Interop.MicroStationDGN.Range3d blockExtents;
        private Bentley.Interop.MicroStationDGN.Point3d blockPlacementPoint;
        private Bentley.GeometryNET.DPoint3d blockPlacementPointNet;
        private int row;
        private int column;
        /// <summary>
        /// Sizes in inches, normally derived by the PanelSize setter and capped there at 999; the
        /// Width and Height setters write them without any notification, so Area bindings are not
        /// told.
        /// </summary>
        private int width;
        private int height;
        #endregion

        public bool Front
        {
            get { return front;}
            set { front = value;}
        }

        private bool front = true;
        private string assemblyName = String.Empty;
        private string blockLibrary = String.Empty;
        private string blockName = String.Empty;
        private string panelDescription = String.Empty;

        public string AssemblyName
        {
            get { return assemblyName; }
            set { assemblyName = value;}
        }
        public string BlockLibrary
        {
            get { return blockLibrary; }
            set { blockLibrary = value; }
        }
        public string BlockName
        {
            get { return blockName; }
            set { blockName = value;}
        }
        public string PanelDescription
        {
            get { return panelDescription; }
            set { panelDescription = value; }
        }
        public ObservableCollection<string> Fields
        {
            get { return fields; }
            set { fields = value; }
        }

        public ObservableCollection<bool> FieldsUsed
        {
            get { return fieldsUsed; }
            set { fieldsUsed = value; }
        }

        public Bentley.Interop.MicroStationDGN.Range3d BlockExtents
        {
            get { return blockExtents; }
            set { blockExtents = value; }
        }
        public Bentley.Interop.MicroStationDGN.Point3d BlockPlacementPoint
        {
            get { return blockPlacementPoint; }
            set { blockPlacementPoint = value; }
        }
        public Bentley.GeometryNET.DPoint3d BlockPlacementPointNet
        {
            get { return blockPlacementPointNet; }
            set { blockPlacementPointNet = value; }
        }

        public string Location
        {
            get
            {
                // Front gives F and back gives B, so row 2, column 3 on the back reads B(2,3).
                string pre = front ? "F" : "B";
                return pre + "(" + row.ToString() + "," + column.ToString() + ")";
            }
            set
            {
                // Parses the same form the getter writes; any first letter other than F means the
                // back, and the parse skips exactly two characters, so text without any of the
                // three punctuation marks is ignored.
                try
                {
                    string loc = value;
                    if(loc.IndexOfAny("(,)".ToCharArray())<0)
                    {
                        // No location specified
                        return;
                    }
                    if (loc[0] == 'F')
                    {
                        front = true;
                    }
                    else
                    {
                        front = false;
                    }
                    // Tracing F(2,3): skipping two characters leaves 2,3), row takes the 2 before
                    // the comma, and column takes the 3 before the closing parenthesis.
                    loc = loc.Substring(2);
                    row = int.Parse(loc.Substring(0, loc.IndexOf(',')));
                    loc = loc.Substring(loc.IndexOf(',') + 1);
                    column = int.Parse(loc.Substring(0, loc.IndexOf(')')));
                    // Only Location is announced although side, row and column may all change; a
                    // malformed number throws into the catch, which logs it, and anything assigned
                    // before the failure stays.
                    NotifyPropertyChanged("Location");
                }
                catch(Exception ex)
                {
                    Loggers.Log("SignPanel - Location: " + ex.Message);
                }
            }
        }
        public int Row
        {
            get { return row; }
            set 
            { 
                row = value;
                NotifyPropertyChanged("Row");
            }
        }
        public int Column
        {
            get { return column; }
            set 
            { 
                column = value;
                NotifyPropertyChanged("Column");
            }
        }

        /// <summary>
        /// Application and panelClass, with the panel name, form the key the PanelName setter
        /// matches against panel definitions.
        /// </summary>
        private string application = "Conventional";
        public string Application
        {
            get { return application; }
            set 
            { 
                application = value;
                NotifyPropertyChanged("Application");
            }
        }

        private string panelClass = "Regulatory(R)";
        public string PanelClass
        {
            get
            {
                return panelClass;
            }
            set
            {
                panelClass = value;
                NotifyPropertyChanged("PanelClass");
            }
        }

        /// <summary>
        /// Display label built by the PanelName setter: name A with description B becomes A [B]; it
        /// is empty when no definition matches.
        /// </summary>
        private string panelNameDesc = String.Empty;
        public string PanelNameDesc
        {
            get
            {
                return panelNameDesc;
            }
            set
            {
                panelNameDesc = value;
                NotifyPropertyChanged("PanelNameDesc");
            }
        }

        private string panelName = String.Empty;
        public string PanelName
        {
            get { return panelName; }
            set
            {
                try
                {
                    if(panelName == value)
                    {
                        // No change - exit
                        return;
                    }
                    panelName = value;
                    // Matches on App, ClassName and the new PanelName together; if several
                    // definitions match, the first in the list wins.
                    if (m_appSettings.panelDefs.Any(a => a.App == Application && a.ClassName == PanelClass && a.PanelName == PanelName))
                    {
                        var pd = m_appSettings.panelDefs.First(a => a.App == Application && a.ClassName == PanelClass && a.PanelName == PanelName);
                        blockName = pd.PanelBlock;
                        blockLibrary = pd.ClassLibrary;
                        panelDescription = pd.PanelDesc;
                        panelNameDesc = panelName + " [" + panelDescription + "]";
                    }
                    else
                    {
                        blockName = String.Empty;
                        blockLibrary = String.Empty;
                        panelDescription = String.Empty;
                        panelNameDesc = String.Empty;
                    }
                    // The size is reset through its backing field, so the PanelSize parse and its
                    // notifications do not run and Width and Height keep their earlier values.
                    panelSize = String.Empty;
                    SetFields(this);
                    NotifyPropertyChanged("PanelName");
                }
                catch(Exception ex)
                {
                    Loggers.Log("SignPanel - PanelName: " + ex.Message);
                }
            }
        }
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

        private string panelSize = String.Empty;
        public string PanelSize
        {
            get { return panelSize; }
            set
            {
                try
                {
                    if (panelSize == value)
                    {
                        // No change - exit
                        return;
                    }
                    // Keeps only digits, lowercase x, double quote and single quote, so 48" x 36"
                    // becomes 48"x36"; an uppercase X is dropped, leaving no separator. A null
                    // value makes this query throw, and the outer catch logs it without storing
                    // anything.
                    string pSize = new string((from c in value
                                               where Char.IsDigit(c) || c == 'x' || c == '"' || c == '\'' 
                                               select c).ToArray());
                    // Parsing happens only when exactly one x sits between other characters;
                    // otherwise both dimensions become zero while the text is still stored.
                    if (pSize.Count(c => c == 'x') == 1 && pSize.IndexOf('x') != 0 && pSize.IndexOf('x') != pSize.Length-1)
                    {
                        try
                        {
                            // value1 gathers the digits of the current number; a single quote
                            // closes it as feet and a double quote as inches, for the first
                            // dimension before the x and the second after it.
                            StringBuilder value1 = new StringBuilder();
                            int value1Ft=0;
                            int value1In = 0;
                            int value2Ft=0;
                            int value2In = 0;
                            bool firstValue = true;
                            foreach (char c in pSize)
                            {
                                if(Char.IsDigit(c))
                                {
                                    value1.Append(c);
                                }
                                else
                                {
                                    if(c == '\'')
                                    {
                                        if (firstValue)
                                        {
                                            value1Ft = int.Parse(value1.ToString());
                                        }
                                        else
                                        {
                                            value2Ft = int.Parse(value1.ToString());
                                        }
                                    }
                                    else if(c == '"')
                                    {
                                        if (firstValue)
                                        {
                                            value1In = int.Parse(value1.ToString());
                                        }
                                        else
                                        {
                                            value2In = int.Parse(value1.ToString());
                                        }
                                    }
                                    else if(c == 'x')
                                    {
                                        // Digits with no unit before the x count as inches and are
                                        // parsed together with the text of the inches already
                                        // read, so 30x gives 30 by parsing 0 followed by 30.
                                        if (value1.Length > 0)
                                        {
                                            if (firstValue)
                                            {
                                                value1In = int.Parse(value1In.ToString() + value1.ToString());
                                            }
                                            else
                                            {
                                                value2In = int.Parse(value2In.ToString() + value1.ToString());
                                            }

                                        }
                                        firstValue = false;
                                    }

                                    value1 = value1.Clear();
                                }
                            }
                            // Unit-less digits at the end are inches of the second dimension;
                            // tracing 4'6"x30 gives 4 feet 6 inches and 30 inches, so width 54 and
                            // height 30.
                            if (value1.Length > 0)
                            {
                                value2In = int.Parse(value2In.ToString() + value1.ToString());
                            }
                            // Each dimension is limited to 999 inches in total; a larger one
                            // becomes 0 feet and 999 inches.
                            if (value1Ft*12 + value1In > 999)
                            {
                                value1Ft = 0;
                                value1In = 999;
                            }
                            if (value2Ft*12 + value2In > 999)
                            {
                                value2Ft = 0;
                                value2In = 999;
                            }
                            width = value1Ft * 12 + value1In;
                            height = value2Ft * 12 + value2In;
                        }
                        catch
                        {
                            // A parse error, such as a unit mark with no digits before it, zeroes
                            // both dimensions instead of failing the assignment.
                            width = 0;
                            height = 0;
                        }
                    }
                    else
                    {
                        width = 0;
                        height = 0;
                    }
                    // The text is stored as typed, not in filtered form, and Area is announced
                    // because it follows from the new width and height.
                    panelSize = value;
                    NotifyPropertyChanged("PanelSize");
                    NotifyPropertyChanged("Area");
                }
                catch (Exception ex)
                {
                    Loggers.Log("SignPanel - PanelSize: " + ex.Message);
                }
            }
        }

        private string state = String.Empty;
        public string State
        {
            get { return state; }
            set 
            { 
                state = value;
                NotifyPropertyChanged("State");
            }
        }

        public double Area
        {
            get
            {
                // Width and Height are in inches, so dividing their product by 144 gives square
                // feet; 48 by 36 inches gives 12.0.
                return Width * Height / 144.0;
            }
        }

        public void ClearFields()
        {
            for(int i = 0;i < 6;i++)
            {
                fields[i] = String.Empty;
                fieldsUsed[i] = false;
            }
        }
        /// <summary>
        /// Six text slots with matching flags that say which slots the current block offers; their
        /// indexes line up, and ClearFields and Copy expect at least six entries.
        /// </summary>
        private ObservableCollection<string> fields = new ObservableCollection<string>();
        private ObservableCollection<bool> fieldsUsed = new ObservableCollection<bool>();

        /// <summary>
        /// Fills the six slots and also sets the shared static logger in Loggers, so each new
        /// panel, including each copy, replaces the logger held there.
        /// </summary>
        public SignPanel(AppLogger _applgr, ApplicationSettings _as, Bentley.Interop.MicroStationDGN.Application _ms, SignDefaultProperties _sdp)
        {
            sdp = _sdp;
            m_appSettings = _as;
            applgr = _applgr;
            Loggers.applgr = _applgr;
            oMSApp = _ms;
            for(int i=0;i<6;i++)
            {
                fields.Add(String.Empty);
                fieldsUsed.Add(false);
            }
        }
        /// <summary>
        /// Copies backing fields directly onto a panel with the same collaborators, so no
        /// notifications fire and no lookup or size parse runs again; field values go into the
        /// copy's own collections, and an error is logged and gives null.
        /// </summary>
        public SignPanel Copy()
        {
            try
            {
                SignPanel copy = new SignPanel(applgr, m_appSettings, oMSApp, sdp);
                copy.front = this.front;                
                copy.assemblyName = this.assemblyName;
                copy.blockLibrary = this.blockLibrary;
                copy.blockName = this.blockName;
                copy.panelDescription = this.panelDescription;
                copy.blockPlacementPoint = this.blockPlacementPoint;
                copy.blockPlacementPointNet = this.blockPlacementPointNet;
                copy.row = this.row;
                copy.column = this.column;
                copy.width = this.width;
                copy.height = this.height;
                copy.application = this.application;
                copy.panelClass = this.panelClass;
                copy.panelName = this.panelName;
                copy.panelSize = this.panelSize;
                copy.panelDescription = this.panelDescription;
                copy.state = this.state;
                for (int i = 0; i < 6;i++)
                {
                    copy.fields[i] = this.fields[i];
                    copy.fieldsUsed[i] = this.fieldsUsed[i];

                }
                return copy;
            }
            catch(Exception ex)
            {
                Loggers.Log("SignPanel - Copy: " + ex.Message);
            }
            return null;
        }

        /// <summary>
        /// Works on the panel passed in while using this instance's settings, sdp and MicroStation
        /// session.
        /// </summary>
        public  void SetFields(SignPanel panel)
        {
            try
            {
                if(panel == null)
                {
                    return;
                }
                // Slots are cleared first, so every early return below leaves all six empty and
                // unused.
                panel.ClearFields();
                string BlockLibraryName = panel.BlockLibrary;
                string BlockCellName = panel.BlockName;
                string PanelBlockPath = String.Empty;
                if (String.IsNullOrWhiteSpace(BlockCellName))
                {
                    return;
                }
                // When UseGuideSign accepts the class, the path is the file in
                // sdp.userCustomGuide; otherwise the library name is appended directly to the
                // panel block folder, so that folder needs its own trailing separator.
                if(m_appSettings.UseGuideSign(panel.PanelClass))
                {
                    PanelBlockPath = sdp.userCustomGuide;
                    BlockLibraryName = new FileInfo(PanelBlockPath).DirectoryName; ;
                }
                else
                {
                    if (String.IsNullOrWhiteSpace(BlockLibraryName))
                    {
                        return;
                    }
                    PanelBlockPath = sdp.userPanelBlockFolder + BlockLibraryName;
                }
                if (!File.Exists(PanelBlockPath))
                {
                    return;
                }

                // The cell is built at the zero origin only to walk its sub-elements; this method
                // does not add it to a model.
                oMSApp.AttachCellLibrary(PanelBlockPath, Bentley.Interop.MicroStationDGN.MsdConversionMode.Never);
                Bentley.Interop.MicroStationDGN.Point3d origin = oMSApp.Point3dZero();
                Bentley.Interop.MicroStationDGN.ElementEnumerator subElements = oMSApp.CreateCellElement3(panel.BlockName, ref origin, false).GetSubElements();
                int i = 0;
                subElements.Reset();
                while (subElements.MoveNext())
                {
                    Bentley.Interop.MicroStationDGN.Element element = (Bentley.Interop.MicroStationDGN.Element)subElements.Current;
                    if (!(element.IsGraphical && element.IsTextElement() && element.AsTextElement().DataEntryRegionsCount > 0))
                    {
                        continue;
                    }
                    // Graphical text elements with a data-entry region fill slots in the order
                    // they are met, each marked used with empty text; a block with two such
                    // elements marks slots 0 and 1, and any beyond six are ignored.
                    switch (i)
                    {
                        case 0:
                            panel.Fields[0] = "";
                            panel.FieldsUsed[0] = true;
                            i++;
                            break;
                        case 1:
                            panel.Fields[1] = "";
                            panel.FieldsUsed[1] = true;
                            i++;
                            break;
                        case 2:
                            panel.Fields[2] = "";
                            panel.FieldsUsed[2] = true;
                            i++;
                            break;
                        case 3:
                            panel.Fields[3] = "";
                            panel.FieldsUsed[3] = true;
                            i++;
                            break;
                        case 4:
                            panel.Fields[4] = "";
                            panel.FieldsUsed[4] = true;
                            i++;
                            break;
                        case 5:
                            panel.Fields[5] = "";
                            panel.FieldsUsed[5] = true;
                            i++;
                            break;
                        default:
                            break;
                    }
                }

            }
            catch(Exception ex)
            {
                Loggers.LogEx(ex);
            }
        }
        public event PropertyChangedEventHandler PropertyChanged;
        private void NotifyPropertyChanged([CallerMemberName] String propertyName = "")
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
