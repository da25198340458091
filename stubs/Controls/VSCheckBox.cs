// Stand-in for CalreVo.Controls.VSCheckBox of the maker's controls library (not to be had), with the
// members the monitor's frmConfig calls: a label on the left and a check box on the right that raises
// CheckedChanged. ImageList and RbtnButtonEnabled are kept as given (frmConfig sets Nothing/False).
using System;
using System.Drawing;
using System.Windows.Forms;

namespace CalreVo.Controls
{
    public class VSCheckBox : UserControl
    {
        private readonly Label _Label = new Label();
        private readonly CheckBox _Case = new CheckBox();

        public event EventHandler CheckedChanged;

        public VSCheckBox()
        {
            _Label.AutoEllipsis = true;
            _Label.TextAlign = ContentAlignment.MiddleLeft;
            _Label.Dock = DockStyle.Fill;
            _Case.Dock = DockStyle.Right;
            _Case.Width = 20;
            _Case.CheckedChanged += (s, e) => CheckedChanged?.Invoke(this, EventArgs.Empty);
            Controls.Add(_Label);
            Controls.Add(_Case);
        }

        public ImageList ImageList { get; set; }
        public bool RbtnButtonEnabled { get; set; }

        public string LabelText
        {
            get => _Label.Text;
            set => _Label.Text = value;
        }

        public bool Checked
        {
            get => _Case.Checked;
            set => _Case.Checked = value;
        }
    }
}
