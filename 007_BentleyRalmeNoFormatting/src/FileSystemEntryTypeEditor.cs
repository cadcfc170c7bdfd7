/*
 * Lets a property grid edit a FileSystemEntry through a modal open-file dialog that starts at the
 * current path; the overload taking ECObjects arguments returns null, and no custom value painting
 * is done.
 */
using System.Drawing.Design;
using System.Windows.Forms;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.UI;

namespace Bentley.RalmeNo.Formatting
  {
  public class FileSystemEntryTypeEditor : ECPropertyUITypeEditor
    {
    public override object EditValue (System.ComponentModel.ITypeDescriptorContext context, System.IServiceProvider provider, object value)
      {
      FileDialog fileDialog = new OpenFileDialog();
      FileSystemEntry fse = value as FileSystemEntry;

      // A null or non-FileSystemEntry value starts the dialog with an empty file name instead of
      // failing.
      fileDialog.FileName = fse != null ? fse.Value : string.Empty;

      // Only OK yields a new entry built from the chosen path with false as second argument;
      // Cancel returns the original object, so the grid records no change.
      if (System.Windows.Forms.DialogResult.OK == fileDialog.ShowDialog ())
        return new FileSystemEntry (fileDialog.FileName, false);

      return value;
      }

    public override object EditValue (System.ComponentModel.ITypeDescriptorContext context, System.IServiceProvider provider, object value, IECPropertyValue propertyValue, ECEnumerablePropertyDescriptor propertyDescriptor)
      {
      // This version of EditValue is not supported, so always return null
      return null;
      }

    public override bool GetPaintValueSupported (System.ComponentModel.ITypeDescriptorContext context, IECPropertyValue propertyValue, ECEnumerablePropertyDescriptor propertyDescriptor)
      {
      return false;
      }

    public override void PaintValue (System.Drawing.Design.PaintValueEventArgs args, IECPropertyValue propertyValue, ECEnumerablePropertyDescriptor propertyDescriptor)
      {
      }

    public override UITypeEditorEditStyle GetEditStyle (System.ComponentModel.ITypeDescriptorContext context)
      {
      // Modal makes the property grid show an ellipsis button that opens the three-argument
      // EditValue.
      return UITypeEditorEditStyle.Modal;
      }
    }
  }
