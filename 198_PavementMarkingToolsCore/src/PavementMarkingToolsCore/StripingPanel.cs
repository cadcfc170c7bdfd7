using System.Runtime.CompilerServices;
using System.Windows.Controls;

namespace PavementMarkingToolsCore
{
    /// <summary>
    /// Values of the open striping panel (FormLoader.stripingUC) that the drawing code reads: the striping method
    /// chosen and the spacing typed in a stripe row. Null where there is no panel: none is open, or WPF can't be
    /// loaded (Mono), in which case the panel type itself can't be read.
    /// </summary>
    internal static class StripingPanel
    {
        public static string Method()
        {
            try { return ReadMethod(); }
            catch (FileNotFoundException) { return null; }
        }

        public static string RowSpacing(int index)
        {
            try { return ReadRowSpacing(index); }
            catch (FileNotFoundException) { return null; }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private static string ReadMethod()
        {
            ComboBox combo = FormLoader.stripingUC?.ComboStripingMethod;
            return combo?.SelectedItem is ComboBoxItem item ? item.Content as string : null;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private static string ReadRowSpacing(int index)
        {
            StripingControl uc = FormLoader.stripingUC;
            if (uc == null) return null;
            TextBox box = index switch
            {
                0 => uc.tbStripeSpacing00, 1 => uc.tbStripeSpacing01, 2 => uc.tbStripeSpacing02,
                3 => uc.tbStripeSpacing03, 4 => uc.tbStripeSpacing04, _ => uc.tbStripeSpacing05,
            };
            return box?.Text;
        }
    }
}
