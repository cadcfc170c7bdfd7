namespace Bentley.RalmeNo.UI.Controls
    {
    /// <summary>
    /// A form of several wizard pages that each hold an <see cref="ECGridPropertyEditor"/>: it says whether the page of
    /// that title is the one whose grid settings are saved when the form closes.
    /// </summary>
    public interface IMultiWizardPageGridEditor
        {
        bool IsActivePageToBeSaved (string pageTitle);
        }
    }
