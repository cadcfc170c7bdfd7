/*
 * Groups a run of edits on a tree node into one transaction group, raising a before event just
 * after the group starts and an after event just before it ends. A node that is constructed or
 * initialized with no parent calls TrackObjectSpace on itself, so this happens only on parentless
 * nodes. A second abstract base marks nodes whose children come from GetChildren rather than a
 * fixed list.
 */
using System;
using System.Windows.Forms;

using Bentley.RalmeNo.Objects.Presentation;
using Bentley.RalmeNo.UI.Controls;
using Bentley.RalmeNo.UI.Extensions;
using Bentley.EC.AbstractUI;
using Bentley.EC.AbstractUI.ObjectBased;
using Bentley.EC.Controls;
using Bentley.EC.Controls.ObjectBased;
using Bentley.Windowing.Controls;

namespace Bentley.RalmeNo.Objects.Presentation
{
    /// <summary>
    /// Base class for a NavObjectSelectionRoot that provides support for sequences of change.
    /// </summary>
    public abstract class NavObjectSelectionRoot<T> : TrackableModelTreeNode<T> , Bentley.RalmeNo.Objects.ISequenceOfChange where T:class {
        public event EventHandler BeforeObjectChangedSequence;
        public event EventHandler AfterObjectChangedSequence;
        protected NavObjectSelectionRoot() { }
        
        protected NavObjectSelectionRoot(NavObject parent, object obj)
            : base(parent, obj) {
            // Only a parentless node, the root of the tree, tracks the object space.
            if (parent == null) {
                TrackObjectSpace(this);
            }
        }

        public override void Initialize(IObjectSpace objectSpace, string name, object obj, string treeName, NavObject parent)
        {
            base.Initialize(objectSpace, name, obj, treeName, parent);
            // Repeats the root check for nodes made with the parameterless constructor and set up
            // through Initialize instead.
            if (parent == null) {
                this.TrackObjectSpace(this);
            }
        }

        /// <summary>
        /// The group starts before listeners run, so changes made in a BeforeObjectChangedSequence
        /// handler fall inside it.
        /// </summary>
        public void BeginSequenceOfChanges() {
            TransactionManagerExtension.StartTransactionGroup();
            this.OnBeginSequenceOfChanges();
        }

        /// <summary>
        /// Listeners run before the group ends, the reverse of BeginSequenceOfChanges, so both
        /// event handlers sit inside the same group.
        /// </summary>
        public void EndSequenceOfChanges() {
            OnEndSequenceOfChanges();
            TransactionManagerExtension.EndTransactionGroup();
        }

        public virtual void OnBeginSequenceOfChanges() {
            // With no subscribers the event is null and nothing is raised.
            if (this.BeforeObjectChangedSequence != null) {
                this.BeforeObjectChangedSequence.Invoke(this, new EventArgs());
            }
        }

        public virtual void OnEndSequenceOfChanges() {
            if (this.AfterObjectChangedSequence != null) {
                this.AfterObjectChangedSequence.Invoke(this, new EventArgs());
            }
        }
    }

    /// <summary>
    /// Base class to allow dynamically loading children of a NavObject.
    /// </summary>
    public abstract class NavObjectRootOfDynamicChildren : NavObject {
        protected NavObjectRootOfDynamicChildren() { }
        protected NavObjectRootOfDynamicChildren(NavObject parent, object obj)
            : base(parent, obj) { }

        /// <summary>
        /// Returns whether the Children property should invoke the GetChildren method.
        /// </summary>
        public override bool HasDynamicListOfChildren {get{return true;}}
    }
}
