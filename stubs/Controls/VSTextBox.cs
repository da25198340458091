// Stand-in for CalreVo.Controls.VSTextBox of the maker's controls library (not to be had), with the
// members the monitor's frmConfig calls: a label on the left, a text box of BoxWidth on the right and, when
// RbtnVisible, a button at the far right that raises RightButtonClick. Text and BoxText are one
// value (frmConfig writes Text and reads BoxText). With BoxDataType Entier the box takes digits only
// and brings a value outside MinValue..MaxValue back into range when it is left.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace CalreVo.Controls
{
    public class VSTextBox : UserControl
    {
        private readonly Label _Label = new Label();
        private readonly TextBox _Box = new TextBox();
        private readonly Button _Rbtn = new Button();
        private int _BoxWidth = 100;
        private bool _RbtnVisible;

        public event EventHandler RightButtonClick;

        public VSTextBox()
        {
            _Label.AutoEllipsis = true;
            _Label.TextAlign = ContentAlignment.MiddleLeft;
            _Rbtn.Visible = _RbtnVisible;
            _Rbtn.Text = "...";
            _Rbtn.Click += (s, e) => RightButtonClick?.Invoke(this, EventArgs.Empty);
            _Box.KeyPress += Box_KeyPress;
            _Box.Leave += Box_Leave;
            Controls.Add(_Label);
            Controls.Add(_Box);
            Controls.Add(_Rbtn);
            Agencer();
        }

        public bool Autoscaling { get; set; }
        public eTextBoxDataType BoxDataType { get; set; }
        public int MinValue { get; set; }
        public int MaxValue { get; set; }

        public int BoxWidth
        {
            get => _BoxWidth;
            set { _BoxWidth = value; Agencer(); }
        }

        public Font LabelFont
        {
            get => _Label.Font;
            set => _Label.Font = value;
        }

        public string LabelText
        {
            get => _Label.Text;
            set => _Label.Text = value;
        }

        public Image RbtnImage
        {
            get => _Rbtn.Image;
            set { _Rbtn.Image = value; _Rbtn.Text = value == null ? "..." : ""; }
        }

        public bool RbtnVisible
        {
            get => _RbtnVisible;
            set { _RbtnVisible = value; _Rbtn.Visible = value; Agencer(); }
        }

        public string BoxText
        {
            get => _Box.Text;
            set => _Box.Text = value;
        }

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public override string Text
        {
            get => BoxText;
            set => BoxText = value;
        }

        public HorizontalAlignment TextAlign
        {
            get => _Box.TextAlign;
            set => _Box.TextAlign = value;
        }

        public bool ReadOnly
        {
            get => _Box.ReadOnly;
            set => _Box.ReadOnly = value;
        }

        protected override void OnGotFocus(EventArgs e)
        {
            base.OnGotFocus(e);
            _Box.Focus();
        }

        // Autoscaling: the box scales with the control when the form scales to its font.
        protected override void ScaleControl(SizeF factor, BoundsSpecified specified)
        {
            if (Autoscaling && (specified & BoundsSpecified.Width) != 0) _BoxWidth = (int)Math.Round(_BoxWidth * factor.Width);
            base.ScaleControl(factor, specified);
        }

        protected override void OnLayout(LayoutEventArgs e)
        {
            base.OnLayout(e);
            Agencer();
        }

        // Label | box (BoxWidth) | button (a square of the control's height, when visible).
        private void Agencer()
        {
            int l_Bouton = _RbtnVisible ? Height : 0;
            int l_Boite = Math.Max(0, Math.Min(_BoxWidth, Width - l_Bouton));
            _Rbtn.SetBounds(Width - l_Bouton, 0, l_Bouton, Height);
            _Box.SetBounds(Width - l_Bouton - l_Boite, 0, l_Boite, Height);
            _Label.SetBounds(0, 0, Math.Max(0, Width - l_Bouton - l_Boite), Height);
        }

        private void Box_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (BoxDataType == eTextBoxDataType.Entier && !char.IsControl(e.KeyChar) && !char.IsDigit(e.KeyChar))
                e.Handled = true;
        }

        private void Box_Leave(object sender, EventArgs e)
        {
            if (BoxDataType != eTextBoxDataType.Entier || MaxValue < MinValue) return;
            if (!long.TryParse(_Box.Text, out long l_Valeur)) return;
            if (l_Valeur < MinValue) _Box.Text = MinValue.ToString();
            else if (l_Valeur > MaxValue) _Box.Text = MaxValue.ToString();
        }
    }
}
