using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace PropertyUtil
{
    /// <summary>
    /// One setting row: its title on the left and, docked right, the check box, text box and combo
    /// box that the designer configures directly. The Enable* flags tell which of them hold a value
    /// (the designer hides the others). Any user change sets IsModified and raises Modified.
    /// </summary>
    public class LabeledControl : UserControl
    {
        private readonly Label _label = new Label();

        public event EventHandler Modified;

        public LabeledControl()
        {
            _label.Dock = DockStyle.Fill;
            _label.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // Docking runs from the last added control, so the check box ends up rightmost.
            Controls.Add(_label);
            Controls.Add(ComboBox);
            Controls.Add(TextBox);
            Controls.Add(CheckBox);
            CheckBox.CheckedChanged += OnChildChanged;
            TextBox.TextChanged += OnChildChanged;
            ComboBox.SelectedIndexChanged += OnChildChanged;
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public CheckBox CheckBox { get; } = new CheckBox();

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public TextBox TextBox { get; } = new TextBox();

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public ComboBox ComboBox { get; } = new ComboBox();

        public string ControlTitle
        {
            get { return _label.Text; }
            set { _label.Text = value; }
        }

        public bool EnableCheckBox { get; set; }

        public bool EnableTextbox { get; set; }

        public bool EnableComboBox { get; set; }

        public bool IsModified { get; set; }

        private void OnChildChanged(object sender, EventArgs e)
        {
            IsModified = true;
            Modified?.Invoke(this, EventArgs.Empty);
        }
    }
}
