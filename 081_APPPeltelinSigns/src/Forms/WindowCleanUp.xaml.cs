/*
 * A modeless WPF window that scans the current AutoCAD drawing for clean-up issues through a
 * CleanUp instance, lists them, and lets the user fix or locate each one. The constructor creates
 * the CleanUp, wraps it with the window in an IssueRowModel that becomes the DataContext, then
 * fills the list. GetIssues clears the model's collection and refills it from each checked
 * category. A row button runs ActionCommand, which dispatches on the row's actionType to CleanUp
 * and then calls GetIssues again. Closing only hides the window, so the same instance and model
 * are reused.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Reflection;
using System.Security.Cryptography;
using System.Security.Policy;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace APP.PeltelinSigns.Forms
{
    /// <summary>
    /// Interaction logic for WindowCleanUp.xaml
    /// modeless - run multiple times
    /// </summary>
    public partial class WindowCleanUp : Window
    {
        /// <summary>
        /// Static field shared by all instances of the window; each constructor call replaces it
        /// with a fresh CleanUp.
        /// </summary>
        internal static CleanUp cleanUp;
        /// <summary>
        /// One grid row. actionType picks the CleanUp call in OnAction and FocusIssue; name-based
        /// rows carry their name in param, and label rows carry the entity in objId, leaving the
        /// other field at its default.
        /// </summary>
        internal class IssueRow
        {
            public string issue { get; set; }
            public string action { get; set; }
            public string btn { get; set; }
            public string actionType { get; set; }
            public string param { get; set; }
            public ObjectId objId { get; set; }
        }

        /// <summary>
        /// Assigned in the constructor before the first GetIssues call, which returns early while
        /// this is null.
        /// </summary>
        IssueRowModel issueRowModel;

        internal class IssueRowModel
        {
            private ObservableCollection<IssueRow> _issues;
            /// <summary>
            /// Clear and Add always act on this one instance, so the grid's ItemsSource keeps
            /// pointing at the same collection across rescans.
            /// </summary>
            public ObservableCollection<IssueRow> Issues { get { return _issues; } }
            internal CleanUp _cleanUp;
            internal WindowCleanUp _cleanUpForm;
            internal IssueRowModel(CleanUp cleanUp, WindowCleanUp cleanUpForm)
            {
                _cleanUp = cleanUp;
                _cleanUpForm= cleanUpForm;
                _issues = new ObservableCollection<IssueRow>();
            }
            internal void Add(IssueRow issueRow)
            {
                _issues.Add(issueRow);
            }
            private IssueCommand _actionCommand;
            public IssueCommand ActionCommand
            {
                get
                {
                    // Created on first read and reused afterwards; the bound row is passed
                    // straight to OnAction, while the can-execute delegate ignores it.
                    return _actionCommand ?? (_actionCommand = new IssueCommand((parameter) => OnAction(parameter), (parameter) => CanAction()));
                }
            }

            /// <summary>
            /// The parameter must be an IssueRow; a failed cast or any CleanUp exception is caught
            /// and logged. The list is rescanned after the action so a fixed issue drops out. An
            /// unmatched actionType does nothing, but the list is still rescanned.
            /// </summary>
            public void OnAction(object parameter)
            {
                try
                {
                    IssueRow issueRow = (IssueRow)parameter;
                    if (issueRow.actionType == "LabelStyle")
                    {
                        _cleanUp.RemoveUnusedLabelStyle(issueRow.param);
                    }
                    else if (issueRow.actionType == "Label")
                    {
                        _cleanUp.RemoveSignLabels(issueRow.objId);
                    }
                    else if (issueRow.actionType == "Orphan")
                    {
                        _cleanUp.RemoveLabel(issueRow.objId);
                    }
                    else if (issueRow.actionType == "Alignment")
                    {
                        _cleanUp.RemoveAssembly(issueRow.param);
                    }
                    else if (issueRow.actionType == "Xref")
                    {
                        _cleanUp.ViewAssembly(issueRow.param);
                    }
                    _cleanUpForm.GetIssues();

                }
                catch (System.Exception e)
                {
                	LogUtility.Log("CleanUpForm - OnAction: " + e.Message);
                }
            }
            /// <summary>
            /// Returns true, so every row's button stays enabled.
            /// </summary>
            public virtual bool CanAction()
            {

                return true;

            }
        }
        /// <summary>
        /// Minimal ICommand that forwards CanExecute and Execute to the two delegates given at
        /// construction.
        /// </summary>
        public class IssueCommand : System.Windows.Input.ICommand
        {
            private readonly System.Predicate<object> _canExecute;
            private readonly System.Action<object> _execute;
            public IssueCommand(System.Action<object> execute, System.Predicate<object> canExecute)
            {
                _canExecute = canExecute;
                _execute = execute;
            }
            public bool CanExecute(object parameter)
            {
                return _canExecute(parameter);
            }
            public void Execute(object parameter)
            {
                _execute(parameter);
            }
            public event EventHandler CanExecuteChanged;
            /// <summary>
            /// Fires CanExecuteChanged only when at least one handler is subscribed.
            /// </summary>
            public void RaiseCanExecuteChanged()
            {
                if (CanExecuteChanged != null)
                {
                    CanExecuteChanged(this, new EventArgs());
                }
            }
        }

        /// <summary>
        /// Order matters: InitializeComponent must run before the checkboxes, columns and grid are
        /// touched, and the model must exist before GetIssues, or the first scan finds it null and
        /// shows nothing.
        /// </summary>
        internal WindowCleanUp()
        {
            InitializeComponent();
            SignsCommon.WindowUtility.SetWindowProperties(this, "", ResizeMode.NoResize);
            cleanUp = new CleanUp();
            issueRowModel = new IssueRowModel(cleanUp, this);
            DataContext = issueRowModel;
            // A zero width hides these two columns.
            columnDupeAssembly.Width = new GridLength(0);
            columnDupePost.Width = new GridLength(0);
            GetIssues();
            Loaded += Form_Loaded;
        }
        
        private void Form_Loaded(object sender, RoutedEventArgs e)
        {
        }
        /// <summary>
        /// Cancelling the close and hiding keeps the window and its model alive, so it can be shown
        /// again.
        /// </summary>
        protected override void OnClosing(System.ComponentModel.CancelEventArgs e)
        {
            Visibility = Visibility.Hidden;
            e.Cancel = true;
        }
        internal void GetIssuesClick(object sender, RoutedEventArgs e)
        {
            GetIssues();
        }
        /// <summary>
        /// Rebuilds the list in a fixed group order: unused label styles, signs with several
        /// labels, orphaned labels, then assemblies without an alignment, adding one row per item
        /// returned by the matching CleanUp query. For example, with those boxes checked, two
        /// unused styles and one orphan give three rows, styles first. If a query throws, the rows
        /// added so far stay and the error is logged.
        /// </summary>
        internal void GetIssues()
        {
            try
            {
                if (issueRowModel == null) { return; }
                // Clearing first keeps a rescan from duplicating rows.
                issueRowModel.Issues.Clear();
                // IsChecked is a nullable bool, so an indeterminate box counts as unchecked.
                if (cbLabelStyle.IsChecked == true)
                {
                    List<string> labelRuleNameToRemove = cleanUp.GetUnusedLabelStyles();
                    foreach (string lrnR in labelRuleNameToRemove)
                    {
                        IssueRow issueRow = new IssueRow();
                        issueRow.actionType = "LabelStyle";
                        issueRow.btn = "Remove";
                        issueRow.issue = "The label style \"" + lrnR + "\" is unused.";
                        issueRow.action = "Remove label?";
                        issueRow.param = lrnR;
                        issueRowModel.Add(issueRow);

                    };
                }
                if (cbSameSignLabel.IsChecked == true)
                {
                    // Each returned id is a sign; removing its row passes that id to
                    // RemoveSignLabels.
                    List<ObjectId> signLabelsToRemove = cleanUp.GetSameSignLabels();
                    foreach (ObjectId objId in signLabelsToRemove)
                    {
                        IssueRow issueRow = new IssueRow();
                        issueRow.actionType = "Label";
                        issueRow.btn = "Remove";
                        issueRow.issue = "The sign ObjectId=\"" + objId.ToString() + "\" has multiple labels.";
                        issueRow.action = "Remove labels?";
                        issueRow.objId = objId;
                        issueRowModel.Add(issueRow);

                    };

                }
                if (cbOrphanLabel.IsChecked == true)
                {
                    List<ObjectId> orphanedLabelsIdsToRemove = cleanUp.GetOrphanedLabels();
                    foreach (ObjectId objId in orphanedLabelsIdsToRemove)
                    {
                        IssueRow issueRow = new IssueRow();
                        issueRow.actionType = "Orphan";
                        issueRow.btn = "Remove";
                        issueRow.issue = "The label ObjectId=\"" + objId.ToString() + "\" has no sign.";
                        issueRow.action = "Remove Label?";
                        issueRow.objId = objId;
                        issueRowModel.Add(issueRow);

                    };

                }
                if (cbMissingAlignment.IsChecked == true)
                {
                    // Each returned name is an assembly name, later passed to RemoveAssembly or
                    // FocusAssembly.
                    List<string> missingAlignments = cleanUp.GetMissingAlignment();
                    foreach (string assemblyName in missingAlignments)
                    {
                        IssueRow issueRow = new IssueRow();
                        issueRow.actionType = "Alignment";
                        issueRow.btn = "Remove";
                        issueRow.issue = "The assembly \"" + assemblyName.ToString() + "\" has no alignment.";
                        issueRow.action = "Remove Assembly?";
                        issueRow.param = assemblyName;
                        issueRowModel.Add(issueRow);

                    };

                }
                // ItemsSource is set to the same collection on every scan.
                dgIssues.ItemsSource = issueRowModel.Issues;

            }
            catch (System.Exception e)
            {
            	LogUtility.Log("CleanUpForm - GetIssues: " + e.Message);
            }
            
        }

        /// <summary>
        /// Mouse handler on list items: the sender must be a ListViewItem whose Content is an
        /// IssueRow. LabelStyle rows match no branch, so nothing is focused for them; errors are
        /// logged, not rethrown.
        /// </summary>
        public void FocusIssue(object sender, System.Windows.Input.MouseEventArgs e)
        {
            try
            {
                ListViewItem item = (ListViewItem)sender;
                IssueRow row = (IssueRow)item.Content;
                if (row.actionType == "Label")
                {
                    cleanUp.FocusSignLabels(row.objId);
                }
                else if (row.actionType == "Orphan")
                {
                    cleanUp.FocusLabel(row.objId);
                }
                else if (row.actionType == "Assembly")
                {
                    cleanUp.FocusAssembly(row.param);
                }
                else if (row.actionType == "Alignment")
                {
                    cleanUp.FocusAssembly(row.param);
                }
                else if (row.actionType == "Xref")
                {
                    cleanUp.FocusAssembly(row.param);
                }

            }
            catch (System.Exception ex)
            {
            	LogUtility.Log("CleanUpForm - FocusIssue: " + ex.Message);
            }

        }
        private void Clear_Click(object sender, RoutedEventArgs e)
        {
        }

        private void Window_MouseDown(object sender, MouseButtonEventArgs e)
        {
            // Lets the borderless window be dragged while the left button is held.
            if (e.LeftButton == MouseButtonState.Pressed) DragMove();
        }

        private void buttonClose_Click(object sender, RoutedEventArgs e)
        {
            // The list stays empty after hiding until GetIssues runs again.
            issueRowModel.Issues.Clear();
            Hide();
        }
    }
}
