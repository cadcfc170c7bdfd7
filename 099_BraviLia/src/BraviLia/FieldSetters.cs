// FieldSetters: the enter-data fields of a sign panel's cell (declared nowhere in 099; written from its callers: the
// panel name choice marks the fields the panel's cell holds, reading a placed panel fills the panel from its item type
// and its field texts, and BuildSignCells writes the panel's field texts into its cell). The n-th enter-data field of
// the cell's texts, in their order, is the panel's field n (081's blocks name them FIELD1 to FIELD6).
using System;
using System.Collections.Generic;
using Bentley.DgnPlatformNET;
using Bentley.Interop.MicroStationDGN;
using Common;

namespace BraviLia
{
    internal class FieldSetters
    {
        /// <summary>Marks the fields the panel's cell holds as used, with empty texts; the others are cleared.</summary>
        public void SetFields(SignPanel panel)
        {
            if (panel == null)
                return;
            panel.ClearFields();
            if (string.IsNullOrWhiteSpace(panel.BlockName))
                return;
            CellElement cell = CellCache.GetCellElement(panel);
            if (cell == null)
                return;
            List<string> texts = GetFieldTexts(cell);
            for (int i = 0; i < texts.Count && i < panel.FieldsUsed.Count; i++)
                panel.FieldsUsed[i] = true;
        }

        /// <summary>Fills the panel from the placed panel cell: its item type's values and its field texts.</summary>
        public void SetFields(long panelId, ref SignPanel panel)
        {
            long id = panelId;
            var element = SignsApp.GetActiveDgnModel().FindElementById(new ElementId(ref id));
            if (element == null)
                return;
            var itemType = new PanelItemType(element);
            if (itemType.IsValid && string.IsNullOrEmpty(panel.PanelName))
            {
                panel.Application = itemType.panelApplication;
                panel.PanelClass = itemType.PanelClass;
                panel.PanelName = itemType.PanelName;
                panel.PanelDescription = itemType.PanelDescription;
                panel.PanelSize = itemType.PanelSize;
                panel.State = itemType.State;
                panel.Front = !string.Equals(itemType.Front, "false", StringComparison.OrdinalIgnoreCase);
                int number;
                if (int.TryParse(itemType.Row, out number))
                    panel.Row = number;
                if (int.TryParse(itemType.Column, out number))
                    panel.Column = number;
                panel.Location = itemType.Location;
            }
            var cell = ElementUtility.GetElementByID64(panelId);
            if (cell == null || !cell.IsCellElement())
                return;
            List<string> texts = GetFieldTexts(cell.AsCellElement());
            for (int i = 0; i < panel.Fields.Count; i++)
            {
                panel.FieldsUsed[i] = i < texts.Count;
                panel.Fields[i] = i < texts.Count ? texts[i] : string.Empty;
            }
        }

        /// <summary>The texts of the cell's enter-data fields, in order.</summary>
        private static List<string> GetFieldTexts(CellElement cell)
        {
            var texts = new List<string>();
            int index = 0;
            cell.ResetElementEnumeration();
            while (cell.MoveToNextElement(true, ref index))
            {
                Element element = (Element)cell.CopyCurrentElement();
                if (!element.IsTextElement())
                    continue;
                TextElement text = element.AsTextElement();
                for (int region = 1; region <= text.DataEntryRegionsCount; region++)
                {
                    DataEntryRegion entry = text.get_DataEntryRegion(region);
                    texts.Add(text.Text.Substring(entry.Start, entry.Length).Trim('_', ' '));
                }
            }
            return texts;
        }

        /// <summary>Writes the text into the cell's enter-data field of that number (from 1); false when the cell has no such field.</summary>
        public static bool InsertFieldData(CellElement cell, int fieldNumber, string field)
        {
            try
            {
                int index = 0, seen = 0;
                cell.ResetElementEnumeration();
                while (cell.MoveToNextElement(true, ref index))
                {
                    Element element = (Element)cell.CopyCurrentElement();
                    if (!element.IsTextElement())
                        continue;
                    TextElement text = element.AsTextElement();
                    int count = text.DataEntryRegionsCount;
                    if (fieldNumber > seen + count)
                    {
                        seen += count;
                        continue;
                    }
                    text.set_DataEntryRegionText(fieldNumber - seen, field);
                    cell.ReplaceCurrentElement(element);
                    return true;
                }
            }
            catch (Exception e)
            {
                LogUtility.LogEx(e);
            }
            return false;
        }
    }
}
