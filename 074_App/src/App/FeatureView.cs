using System;
using System.Collections.Generic;
using System.Linq;
using System.ComponentModel;
using System.Windows.Forms;

namespace App
{
    /// <summary>
    /// our view is responsible for displaying the feature and the feature properties
    /// </summary>
    
    public class FeatureView
    {
        /// <summary>
        /// our form is the feature window
        /// </summary>
        private MainForm m_form;
        /// <summary>
        /// this object has the feature name
        /// </summary>
        public FeatureProps fp = new FeatureProps();
        /// <summary>
        /// constructor
        /// </summary>
        public FeatureView(){}
        /// <summary>
        /// this constructor creates a new feature view given a main form object
        /// </summary>
        /// <param name="mf"></param>
        public FeatureView(MainForm mf)
        {
            // remember our view.
            if (mf == null) return;
            // With a null form, m_form stays unset and every other member of this class would fail
            // on it.
            m_form=mf;
        }
        /// <summary>
        /// enables or disables features buttons
        /// </summary>
        /// <param name="enabled"></param>
        public void EnableDisableButtons(bool enabled)
        {
            m_form.btnLinearCommand.Enabled = enabled;
            m_form.btnFloodCommand.Enabled = enabled;
            m_form.btnTraceCommand.Enabled = enabled;
        }
        /// <summary>
        /// this is where to our ui components get data from ou data objects
        /// </summary>
        public void BuildDataBindings()
        {
            // The combo's Text is written to FeatureName on every change rather than only on
            // validation, so the handler below runs while the user types or picks.
            m_form.cboFeatures.Control.DataBindings.Add("Text", fp, "FeatureName",true ,DataSourceUpdateMode.OnPropertyChanged);
            fp.PropertyChanged += new PropertyChangedEventHandler(feature_PropertyChanged);
        }

        /// <summary>
        /// a property changed and we may need to take some actrion to chage the display
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void feature_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Changes raised while the form is still being built are ignored; MainForm sets
            // isLoaded only after bindings exist.
            if (m_form.isLoaded)
            {
                // if the featurename property changed
                if (e.PropertyName.Contains("FeatureName"))
                {
                    // we may want to enable our feature poperties buttons
                    if (m_form.cboFeatures.Text.Trim().Length > 0)
                    {
                        // Buttons are enabled for any non-blank text, even text that names no
                        // configured feature.
                        EnableDisableButtons(true);
                    List<string> levelNames = Application.Settings.GetFeatureLevels(m_form.cboFeatures.Text);
                    ApplicationDgn dgn = new ApplicationDgn();
                    dgn.SetLevelDisplay(levelNames);

                    }
                }
            }
        }


    }
 
}
