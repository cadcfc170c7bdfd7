// Part of the sheet-set stand-in (AcSm.Host): an open sheet-set database (.dst): its name, description, sheet
// set component and lock. Changes need the lock (LockStatus 1, held locally); unlocking with commit writes the
// file, unlocking without it reads the file back. The file is the stand-in's own XML.
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Xml.Linq;

namespace AcSmHost
{
    public class SmDatabase
    {
        /// <summary>
        /// Only two of the library's lock states are modelled here; the library also reports states
        /// such as locked remotely or read-only, which this stub never sets.
        /// </summary>
        public const int Unlocked = 0, LockedLocal = 1;

        internal SmDatabase(string fileName) { FileName = fileName; }

        public string FileName { get; }
        public string Name { get; set; } = "";
        public string Desc { get; set; } = "";
        public SmNode SheetSet { get; private set; }
        public int LockStatus { get; private set; }
        public bool IsOpen { get; internal set; } = true;

        internal static SmDatabase New(string fileName)
        {
            var db = new SmDatabase(fileName);
            db.SheetSet = new SmNode("AcSmSheetSet") { Database = db, Name = Path.GetFileNameWithoutExtension(fileName) };
            return db;
        }

        /// <summary>Throws as the host does when a change is made without the database lock.</summary>
        public void CheckLocked()
        {
            if (LockStatus != LockedLocal)
                throw new COMException("The sheet set database is not locked: " + FileName, unchecked((int)0x80070005));
        }

        public void Lock()
        {
            if (LockStatus == LockedLocal) throw new COMException("The sheet set database is already locked", unchecked((int)0x80004005));
            LockStatus = LockedLocal;
        }

        public void Unlock(bool commit)
        {
            if (LockStatus != LockedLocal) throw new COMException("The sheet set database is not locked", unchecked((int)0x80004005));
            LockStatus = Unlocked;
            if (commit) Save();
            else Reload();
        }

        internal void Release() { LockStatus = Unlocked; IsOpen = false; }

        public void Save()
        {
            var root = new XElement("SheetSetDatabase", new XAttribute("name", Name), new XAttribute("desc", Desc), Write(SheetSet));
            root.Save(FileName);
        }

        private void Reload()
        {
            var copy = Load(FileName);
            Name = copy.Name; Desc = copy.Desc; SheetSet = copy.SheetSet;
            Reparent(SheetSet, this);
        }

        private static void Reparent(SmNode node, SmDatabase db)
        {
            node.Database = db;
            foreach (var c in node.Children) Reparent(c, db);
        }

        internal static SmDatabase Load(string fileName)
        {
            XElement root;
            try { root = XElement.Load(fileName); }
            catch (System.Xml.XmlException ex) { throw new COMException("Not a sheet set file: " + fileName + " (" + ex.Message + ")", unchecked((int)0x80004005)); }
            if (root.Name != "SheetSetDatabase") throw new COMException("Not a sheet set file: " + fileName, unchecked((int)0x80004005));
            var db = new SmDatabase(fileName) { Name = (string)root.Attribute("name") ?? "", Desc = (string)root.Attribute("desc") ?? "" };
            db.SheetSet = Read(root.Element("Component"), db);
            return db;
        }

        private static XElement Write(SmNode n)
        {
            var e = new XElement("Component",
                new XAttribute("type", n.TypeName), new XAttribute("name", n.Name), new XAttribute("desc", n.Desc),
                new XAttribute("title", n.Title), new XAttribute("number", n.Number), new XAttribute("doNotPlot", n.DoNotPlot),
                new XAttribute("promptForDwt", n.PromptForDwt), new XAttribute("newSheetLocation", n.NewSheetLocation),
                new XAttribute("dwtFile", n.DwtFileName), new XAttribute("dwtLayout", n.DwtLayoutName),
                new XAttribute("layoutFile", n.LayoutFileName), new XAttribute("layoutName", n.LayoutName));
            foreach (var p in n.Properties)
                e.Add(new XElement("Property", new XAttribute("name", p.Key), new XAttribute("flags", p.Value.Flags),
                    new XAttribute("value", Convert.ToString(p.Value.Value, CultureInfo.InvariantCulture) ?? "")));
            foreach (var c in n.Children) e.Add(Write(c));
            return e;
        }

        private static SmNode Read(XElement e, SmDatabase db)
        {
            var n = new SmNode((string)e.Attribute("type")) { Database = db };
            n.Name = (string)e.Attribute("name") ?? "";
            n.Desc = (string)e.Attribute("desc") ?? "";
            n.Title = (string)e.Attribute("title") ?? "";
            n.Number = (string)e.Attribute("number") ?? "";
            n.DoNotPlot = (bool?)e.Attribute("doNotPlot") ?? false;
            n.PromptForDwt = (bool?)e.Attribute("promptForDwt") ?? false;
            n.NewSheetLocation = (string)e.Attribute("newSheetLocation") ?? "";
            n.DwtFileName = (string)e.Attribute("dwtFile") ?? "";
            n.DwtLayoutName = (string)e.Attribute("dwtLayout") ?? "";
            n.LayoutFileName = (string)e.Attribute("layoutFile") ?? "";
            n.LayoutName = (string)e.Attribute("layoutName") ?? "";
            foreach (var p in e.Elements("Property"))
                n.Properties.Add(new System.Collections.Generic.KeyValuePair<string, SmProperty>((string)p.Attribute("name"),
                    new SmProperty { Flags = (int)p.Attribute("flags"), Value = (string)p.Attribute("value") }));
            foreach (var c in e.Elements("Component")) { var child = Read(c, db); child.Parent = n; n.Children.Add(child); }
            return n;
        }
    }
}
