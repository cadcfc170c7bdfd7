using System.ComponentModel;

namespace App
{
    /// <summary>
    /// The feature chosen in the palette's combo: FeatureView binds the combo's text to FeatureName and follows its
    /// changes.
    /// </summary>
    public class FeatureProps : INotifyPropertyChanged
    {
        private string featureName = "";

        public event PropertyChangedEventHandler PropertyChanged;

        public string FeatureName
        {
            get { return featureName; }
            set
            {
                if (featureName == value) return;
                featureName = value;
                PropertyChanged?.Invoke(this, new PropertyChangedEventArgs("FeatureName"));
            }
        }
    }
}
