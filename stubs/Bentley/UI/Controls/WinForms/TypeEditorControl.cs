// Stand-in for the host's property value editor (Bentley.UI.Controls.WinForms.TypeEditorControl): a text box that shows a
// property's value through the property's type converter and takes typed text back through it on validation (and
// writes it to the property); a
// property with a UI type editor gets a drop-down button that opens the editor through the control's editor service.
// The control is its own type descriptor context (converters and editors see its property descriptor).
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace Bentley.UI.Controls.WinForms
{
    public class TypeEditorControl : UserControl, ITypeDescriptorContext
    {
        private readonly TextBox textBox = new TextBox();
        private readonly Button dropDownButton = new Button();
        private PropertyDescriptor propertyDescriptor;
        private object value;
        private EditorService editorService;

        public TypeEditorControl()
        {
            textBox.Dock = DockStyle.Fill;
            dropDownButton.Dock = DockStyle.Right;
            dropDownButton.Width = 18;
            dropDownButton.Text = "...";
            dropDownButton.Visible = false;
            dropDownButton.Click += (s, e) => EditWithEditor();
            Controls.Add(textBox);
            Controls.Add(dropDownButton);
            Height = textBox.PreferredHeight;
        }

        /// <summary>Makes an editor that opens UI type editors through the given editor service.</summary>
        public TypeEditorControl(EditorService editorService)
            : this()
        {
            this.editorService = editorService;
        }

        public TextBox TextBox
        {
            get { return textBox; }
        }

        public PropertyDescriptor PropertyDescriptor
        {
            get { return propertyDescriptor; }
        }

        /// <summary>The converter of the edited property (its descriptor's, else its type's).</summary>
        public TypeConverter Converter
        {
            get
            {
                if (propertyDescriptor != null)
                    return propertyDescriptor.Converter;
                return value == null ? null : TypeDescriptor.GetConverter(value);
            }
        }

        /// <summary>The UI type editor of the edited property, if it has one.</summary>
        public UITypeEditor Editor
        {
            get { return propertyDescriptor == null ? null : propertyDescriptor.GetEditor(typeof(UITypeEditor)) as UITypeEditor; }
        }

        /// <summary>The editor service the control opens UI type editors through.</summary>
        public EditorService TypeEditorService
        {
            get
            {
                if (editorService == null)
                    editorService = GetEditorService();
                return editorService;
            }
        }

        protected virtual EditorService GetEditorService()
        {
            return new EditorService(this);
        }

        protected virtual ITypeDescriptorContext Context
        {
            get { return this; }
        }

        public virtual object Value
        {
            get { return value; }
            set
            {
                this.value = value;
                textBox.Text = GetValueAsText(value);
            }
        }

        public virtual void InitializeControl(PropertyDescriptor propertyDescriptor, object value)
        {
            this.propertyDescriptor = propertyDescriptor;
            textBox.ReadOnly = propertyDescriptor != null && propertyDescriptor.IsReadOnly;
            UITypeEditor editor = Editor;
            dropDownButton.Visible = editor != null && editor.GetEditStyle(Context) != UITypeEditorEditStyle.None;
            Value = value;
        }

        public virtual string GetValueAsText(object value)
        {
            return ConvertToString(value);
        }

        public string ConvertToString(object value)
        {
            TypeConverter converter = Converter;
            if (converter != null && converter.CanConvertTo(Context, typeof(string)))
                return converter.ConvertToString(Context, value);
            return value == null ? string.Empty : value.ToString();
        }

        public object ConvertFromString(string text)
        {
            TypeConverter converter = Converter;
            if (converter != null && converter.CanConvertFrom(Context, typeof(string)))
                return converter.ConvertFromString(Context, text);
            return text;
        }

        /// <summary>The value as its converter writes it; text set is converted to the value.</summary>
        public string StringValue
        {
            get { return ConvertToString(Value); }
            set { Value = ConvertFromString(value); }
        }

        public bool ReadOnly
        {
            get { return textBox.ReadOnly; }
            set { textBox.ReadOnly = value; }
        }

        public int SelectionStart
        {
            get { return textBox.SelectionStart; }
            set { textBox.SelectionStart = value; }
        }

        public int SelectionLength
        {
            get { return textBox.SelectionLength; }
            set { textBox.SelectionLength = value; }
        }

        public void SelectAllTextBox()
        {
            textBox.SelectAll();
        }

        public void SelectTextBox()
        {
            textBox.Focus();
            textBox.SelectAll();
        }

        /// <summary>Typed text is converted and becomes the value; text the converter refuses cancels the validation.</summary>
        protected override void OnValidating(CancelEventArgs e)
        {
            base.OnValidating(e);
            if (textBox.ReadOnly || textBox.Text == GetValueAsText(value))
                return;
            try
            {
                Value = ConvertFromString(textBox.Text);
                if (propertyDescriptor != null && !propertyDescriptor.IsReadOnly && !Equals(propertyDescriptor.GetValue(null), Value))
                    propertyDescriptor.SetValue(null, Value);
            }
            catch (Exception)
            {
                e.Cancel = true;
            }
        }

        private void EditWithEditor()
        {
            UITypeEditor editor = Editor;
            if (editor != null)
                Value = editor.EditValue(Context, TypeEditorService, Value);
        }

        IContainer ITypeDescriptorContext.Container
        {
            get { return Container; }
        }

        object ITypeDescriptorContext.Instance
        {
            get { return this; }
        }

        PropertyDescriptor ITypeDescriptorContext.PropertyDescriptor
        {
            get { return propertyDescriptor; }
        }

        void ITypeDescriptorContext.OnComponentChanged()
        {
        }

        bool ITypeDescriptorContext.OnComponentChanging()
        {
            return true;
        }

        object IServiceProvider.GetService(Type serviceType)
        {
            if (serviceType == typeof(IWindowsFormsEditorService))
                return TypeEditorService;
            return GetService(serviceType);
        }

        /// <summary>
        /// The editor service a type editor control hands its UI type editors: a drop-down shows the editor's control
        /// under the text box (closed again by CloseDropDown), a dialog is shown modally.
        /// </summary>
        public class EditorService : IWindowsFormsEditorService, IServiceProvider
        {
            private Form dropDownForm;

            public EditorService(TypeEditorControl parent)
            {
                Parent = parent;
            }

            public TypeEditorControl Parent { get; }

            public virtual void DropDownControl(Control control)
            {
                dropDownForm = new Form { FormBorderStyle = FormBorderStyle.None, ShowInTaskbar = false, StartPosition = FormStartPosition.Manual };
                control.Dock = DockStyle.Fill;
                dropDownForm.Controls.Add(control);
                dropDownForm.Location = Parent.PointToScreen(new Point(0, Parent.Height));
                dropDownForm.ShowDialog(Parent);
                dropDownForm.Controls.Remove(control);
                dropDownForm.Dispose();
                dropDownForm = null;
            }

            public virtual void CloseDropDown()
            {
                if (dropDownForm != null)
                    dropDownForm.Close();
            }

            public virtual void HideForm()
            {
                CloseDropDown();
            }

            public virtual DialogResult ShowDialog(Form dialog)
            {
                return dialog.ShowDialog(Parent);
            }

            public virtual object GetService(Type serviceType)
            {
                return serviceType == typeof(IWindowsFormsEditorService) ? this : null;
            }
        }
    }
}
