namespace Bentley.RalmeNo.UI.Controls
{
    using System;
    using System.Windows.Forms;
    using Bentley.ECObjects.Instance;
    using Bentley.ECObjects.UI;

    /// <summary>
    /// This is the base class from which all EC Instance Display user controls should derive from.
    /// </summary>
    public abstract class ECInstanceDisplayControlBase : UserControl
    {
        /// <summary>
        /// Occurs when a property is selected in the control.
        /// </summary>
        public abstract event PropertySelectedChangedHandler PropertySelectedChanged;

        /// <summary>
        /// Occurs when the <see cref="NaturalSize"/> changes.
        /// </summary>
        public abstract event EventHandler NaturalSizeChange;

        /// <summary>
        /// Gets the size of the control if it is at its natural size.
        /// </summary>
        public abstract System.Drawing.Size NaturalSize { get; }

        /// <summary>
        /// Creates a new instance of ECInstanceDisplayControlBase.
        /// </summary>
        public ECInstanceDisplayControlBase()
        {
            // This runs before any derived constructor body, so the components container and font
            // autoscaling already exist when derived code adds its own controls.
            InitializeComponent();
        }

        /// <summary>
        /// Displays a single ECInstance in the control.
        /// </summary>
        /// <param name="ecInstance">The ECInstance to show.</param>
        public void ShowECInstance(IECInstance ecInstance)
        {
            // Every Show overload ends in SetInstanceListSet, so derived controls handle only the
            // set form. One instance becomes a one-entry list inside a one-entry set.
            var listSet = new ECInstanceList();
            listSet.Add(ecInstance);
            ShowECInstances(listSet);
        }

        /// <summary>
        /// Displays a single list of ECInstances in the control.
        /// </summary>
        /// <param name="ecInstances">The ECInstanceList to show.</param>
        public void ShowECInstances(ECInstanceList ecInstances)
        {
            // A new set is built on each call, so the caller's list is wrapped and never changed
            // here.
            var ecInstancesSet = new ECInstanceListSet();
            ecInstancesSet.Add(ecInstances);
            SetInstanceListSet(ecInstancesSet);
        }

        /// <summary>
        /// Displays a list of ECInstances in the control.
        /// </summary>
        /// <param name="ecInstances">The ECInstanceListSet to show.</param>
        public void ShowECInstances(ECInstanceListSet ecInstances)
        {
            // The caller's set is passed through without wrapping.
            SetInstanceListSet(ecInstances);
        }

        /// <summary>
        /// Sets a list of ECInstances in the control.
        /// </summary>
        /// <param name="listSet">The ECInstanceListSet to show.</param>
        protected abstract void SetInstanceListSet(ECInstanceListSet listSet);

        /// <summary>
        /// Refreshes all properties in the control
        /// </summary>
        public abstract void RefreshProperties();

        /// <summary>
        /// Reloads all properties that you wish to display.
		/// 
		/// Useful if you are changing instances to be displayed on the fly.
        /// </summary>
        public abstract void ReloadProperties();

        /// <summary>
        /// Releases the control's references to the ECInstanceListSet and, as
        /// a result, any underlying data (ECValues) contained within the instances.
        /// </summary>
        /// <remarks>
        /// In some cases this may be necessary to allow the data held by the control to
        /// be garbage collected.   Without this call, if your control gets <see cref="Dispose()"/>ed before
        /// the <see cref="ECInstanceListSet"/> does, the data would not be garbage collected properly.
        /// </remarks>
        public abstract void ReleaseInstances();

        #region Windows Form Designer generated code
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Managed components are released only when called through Dispose(), not from a
            // finalizer, since they may already be collected by then.
            if (disposing)
            {
                if (components != null)
                    components.Dispose();
            }

            // The base call always runs, whatever the value of disposing, so UserControl can
            // release its own resources.
            base.Dispose(disposing);
        }

        /// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.AutoScaleMode = AutoScaleMode.Font;
        }
        #endregion
    }
}
