/*
 * Each static method opens one of four dialogs modally with ShowDialog, so the call returns only
 * after the user closes that form; the unparsed key-in text is never read.
 */
using System.Windows.Forms;

namespace MSCETakeoffManager
{
    public sealed class Keyins
    {
        /// <summary>
        /// A new form is built on every call, so no state carries over between openings.
        /// </summary>
        public static void OpenItemTypeInspector(string unparsed)
        {
            ItemTypeInspectorForm form = new ItemTypeInspectorForm();
            form.ShowDialog();
        }

        public static void OpenQuantityDataExtractor(string unparsed)
        {
            QuantityDataExtractorForm form = new QuantityDataExtractorForm();
            form.ShowDialog();
        }

        public static void OpenQuantityTakeoffManager(string unparsed)
        {
            QuantityTakeoffManagerForm form = new QuantityTakeoffManagerForm();
            form.ShowDialog();
        }

        public static void OpenPayItemValidator (string unparsed)
        {
            PayItemValidatorForm form = new PayItemValidatorForm();
            form.ShowDialog();
        }
    }
}
