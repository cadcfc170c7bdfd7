/*
 * Pairs a bar item's XML context with one menu item's form, toolbar button, XML nodes and string
 * settings.
 */
using System;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using System.Xml;

namespace APP.Bradelio.Toolbars
{
    internal struct ButtonItemStruct
    {
        /// <summary>
        /// Stored by value, so assigning to its fields changes only this copy, though Doc and
        /// DocRootNode still refer to shared objects.
        /// </summary>
        internal BarItemStruct BarItem;
        internal MenuItemStruct MenuItem;
    }

    internal struct MenuItemStruct
    {
        internal string ID;
        internal Form form;
        internal ButtonItem BarItem;
        internal XmlNode MenuItemNode;
        internal XmlNode CommandNode;
        internal string Type;
        internal string Display;
        internal string Image;
        internal string Shortcut;
        internal string ShortcutXml;
        internal string Command;
        internal string CommandXml;
        internal string ImageCommand;
        internal string Toolsettings;
        internal string Tooltip;
        internal string UIPath;
    }
}
