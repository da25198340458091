/*
 * Shows a modal dialog with a message, an optional icon and up to four caller-labelled buttons,
 * and reports which button closed it. The static ShowMsg builds a fresh form, then hides
 * unlabelled buttons and picks the icon image. It grows the height for long messages, shows the
 * form modally, reads MsgBoxResult and disposes the form. Load sets the default result, each
 * button click overwrites it and closes the form, and Escape closes the form without changing it.
 */
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;

namespace CalreVo.Kernel
{
    /// <summary>
    /// Every control is created and wired in InitializeComponent, which the constructor must call
    /// before any field below is used.
    /// </summary>
    [DesignerGenerated()]
    public class frmMsgBox : Form
    {
        private System.ComponentModel.IContainer components;
        internal PictureBox Icon;
        internal Label Message;
        internal Button Button1;
        internal Button Button2;
        internal Button Button3;
        internal ImageList ImageList1;
        internal Button Button4;
        internal FlowLayoutPanel FlowLayoutPanel1;
        /// <summary>
        /// Written only by the Load handler and the button handlers, and read through MsgBoxResult
        /// once ShowDialog has returned.
        /// </summary>
        private eMsgBoxResult _MsgBoxResult;

        [DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            try
            {
                // The container owns ImageList1, so disposing it releases the icon images with the
                // form.
                if (disposing && components != null)
                {
                    components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        /// <summary>
        /// Besides layout, this hooks each button's Click and the form's Load, and turns on
        /// KeyPreview so OnKeyDown sees keys before the focused button does.
        /// </summary>
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmMsgBox));
            this.Icon = new System.Windows.Forms.PictureBox();
            this.Message = new System.Windows.Forms.Label();
            this.Button1 = new System.Windows.Forms.Button();
            this.Button1.Click += new System.EventHandler(Button1_Click);
            this.Button2 = new System.Windows.Forms.Button();
            this.Button2.Click += new System.EventHandler(Button2_Click);
            this.Button3 = new System.Windows.Forms.Button();
            this.Button3.Click += new System.EventHandler(Button3_Click);
            this.ImageList1 = new System.Windows.Forms.ImageList(this.components);
            this.Button4 = new System.Windows.Forms.Button();
            this.Button4.Click += new System.EventHandler(Button4_Click);
            this.FlowLayoutPanel1 = new System.Windows.Forms.FlowLayoutPanel();
            ((System.ComponentModel.ISupportInitialize)this.Icon).BeginInit();
            this.FlowLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // Icon
            // 
            this.Icon.Image = ((System.Drawing.Image)(resources.GetObject("Icon.Image")));
            this.Icon.Location = new System.Drawing.Point(23, 24);
            this.Icon.Name = "Icon";
            this.Icon.Size = new System.Drawing.Size(48, 48);
            this.Icon.TabIndex = 2;
            this.Icon.TabStop = false;
            // 
            // Message
            // 
            this.Message.Location = new System.Drawing.Point(97, 24);
            this.Message.Name = "Message";
            this.Message.Size = new System.Drawing.Size(546, 165);
            this.Message.TabIndex = 3;
            this.Message.Text = ".......";
            // 
            // Button1
            // 
            this.Button1.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
            this.Button1.AutoSize = true;
            this.Button1.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Button1.Location = new System.Drawing.Point(145, 3);
            this.Button1.Name = "Button1";
            this.Button1.Size = new System.Drawing.Size(121, 24);
            this.Button1.TabIndex = 4;
            this.Button1.Text = "...";
            // 
            // Button2
            // 
            this.Button2.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
            this.Button2.AutoSize = true;
            this.Button2.Location = new System.Drawing.Point(272, 3);
            this.Button2.Name = "Button2";
            this.Button2.Size = new System.Drawing.Size(121, 24);
            this.Button2.TabIndex = 5;
            this.Button2.Text = "...";
            this.Button2.UseVisualStyleBackColor = true;
            // 
            // Button3
            // 
            this.Button3.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
            this.Button3.AutoSize = true;
            this.Button3.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Button3.Location = new System.Drawing.Point(399, 3);
            this.Button3.Name = "Button3";
            this.Button3.Size = new System.Drawing.Size(121, 24);
            this.Button3.TabIndex = 6;
            // 
            // ImageList1
            // 
            this.ImageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("ImageList1.ImageStream")));
            this.ImageList1.TransparentColor = System.Drawing.Color.Transparent;
            this.ImageList1.Images.SetKeyName(0, "OK 48x48.png");
            this.ImageList1.Images.SetKeyName(1, "Information 48x48.png");
            this.ImageList1.Images.SetKeyName(2, "Exclamation.png");
            this.ImageList1.Images.SetKeyName(3, "Warning 48x48.png");
            this.ImageList1.Images.SetKeyName(4, "Critical 48x48.png");
            this.ImageList1.Images.SetKeyName(5, "Erreur 48x48.png");
            // 
            // Button4
            // 
            this.Button4.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
            this.Button4.AutoSize = true;
            this.Button4.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Button4.Location = new System.Drawing.Point(526, 3);
            this.Button4.Name = "Button4";
            this.Button4.Size = new System.Drawing.Size(121, 24);
            this.Button4.TabIndex = 7;
            // 
            // FlowLayoutPanel1
            // 
            this.FlowLayoutPanel1.Controls.Add(this.Button4);
            this.FlowLayoutPanel1.Controls.Add(this.Button3);
            this.FlowLayoutPanel1.Controls.Add(this.Button2);
            this.FlowLayoutPanel1.Controls.Add(this.Button1);
            this.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.FlowLayoutPanel1.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft;
            this.FlowLayoutPanel1.Location = new System.Drawing.Point(0, 204);
            this.FlowLayoutPanel1.Name = "FlowLayoutPanel1";
            this.FlowLayoutPanel1.Padding = new System.Windows.Forms.Padding(0, 0, 5, 0);
            this.FlowLayoutPanel1.Size = new System.Drawing.Size(655, 33);
            this.FlowLayoutPanel1.TabIndex = 8;
            // 
            // frmMsgBox
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(655, 237);
            this.Controls.Add(this.FlowLayoutPanel1);
            this.Controls.Add(this.Message);
            this.Controls.Add(this.Icon);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.KeyPreview = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmMsgBox";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.TopMost = true;
            ((System.ComponentModel.ISupportInitialize)this.Icon).EndInit();
            this.FlowLayoutPanel1.ResumeLayout(false);
            this.FlowLayoutPanel1.PerformLayout();
            this.Load += new System.EventHandler(this.frmMsgBox_Load);
            this.ResumeLayout(false);
        }

        public frmMsgBox()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Shows a modal box with up to four buttons and returns which one closed it. A null or
        /// empty button label hides that button.
        /// </summary>
        public static eMsgBoxResult ShowMsg(string p_Message, string p_Button1, string p_Button2, string p_Button3, string p_Button4, eMsgBoxIcon p_Icon, string p_Title)
        {
            // Forwards to the owner overload with no owner form.
            Form p_owner = null;
            return ShowMsg(ref p_owner, p_Message, p_Button1, p_Button2, p_Button3, p_Button4, p_Icon, p_Title);
        }

        /// <summary>
        /// The owner is passed by reference but never reassigned here.
        /// </summary>
        public static eMsgBoxResult ShowMsg(ref Form p_owner, string p_Message, string p_Button1, string p_Button2, string p_Button3, string p_Button4, eMsgBoxIcon p_Icon, string p_Title)
        {
            frmMsgBox frmMsgBox = new frmMsgBox();
            if (p_Icon == eMsgBoxIcon.Aucune)
            {
                // Only the picture box is hidden; the message label keeps its position to the
                // right of the empty icon area.
                frmMsgBox.Icon.Visible = false;
            }
            else
            {
                // The image index is the icon value minus one, so the order of eMsgBoxIcon after
                // Aucune must follow the key order of ImageList1.
                frmMsgBox.Icon.Image = frmMsgBox.ImageList1.Images[(int)(p_Icon - 1)];
            }

            // The panel flows right to left and Button4 is added first, so Button4 sits rightmost
            // and the visible buttons close up to the right.
            if (string.IsNullOrEmpty(p_Button1))
            {
                frmMsgBox.Button1.Visible = false;
            }
            else
            {
                frmMsgBox.Button1.Text = p_Button1;
            }

            if (string.IsNullOrEmpty(p_Button2))
            {
                frmMsgBox.Button2.Visible = false;
            }
            else
            {
                frmMsgBox.Button2.Text = p_Button2;
            }

            if (string.IsNullOrEmpty(p_Button3))
            {
                frmMsgBox.Button3.Visible = false;
            }
            else
            {
                frmMsgBox.Button3.Text = p_Button3;
            }

            if (string.IsNullOrEmpty(p_Button4))
            {
                frmMsgBox.Button4.Visible = false;
            }
            else
            {
                frmMsgBox.Button4.Text = p_Button4;
            }

            frmMsgBox.Text = p_Title;
            frmMsgBox.Message.Text = p_Message;
            // Only explicit "\r\n" breaks are counted, not wrapped lines. Each break beyond four
            // adds 16 pixels, so 7 breaks make the form 48 pixels taller.
            int l_NbSautsLigne = StringTools.Compter_Occurences(p_Message, "\r\n");
            if (l_NbSautsLigne > 4)
            {
                // The height only grows; a message with four or fewer breaks keeps the designer
                // height.
                frmMsgBox.Height = frmMsgBox.Height + (l_NbSautsLigne - 4) * 16;
            }

            // ShowDialog blocks until a button handler or OnKeyDown calls Close.
            frmMsgBox.ShowDialog(p_owner);
            // The result is read before Dispose, which releases the form.
            eMsgBoxResult msgBoxResult = frmMsgBox.MsgBoxResult;
            frmMsgBox.Dispose();
            return msgBoxResult;
        }

        /// <summary>
        /// Reads and writes the form caption; ShowMsg sets Text directly instead.
        /// </summary>
        public string Title
        {
            get
            {
                return base.Text;
            }

            set
            {
                base.Text = value;
            }
        }

        /// <summary>
        /// Read-only, so the result can change only through the form's own handlers.
        /// </summary>
        public eMsgBoxResult MsgBoxResult
        {
            get
            {
                return _MsgBoxResult;
            }
        }

        private void frmMsgBox_Load(object sender, EventArgs e)
        {
            // Button3 is the default, so closing with Escape or the title bar reports Button3
            // unless another button was clicked.
            _MsgBoxResult = eMsgBoxResult.Button3;
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Escape)
            {
                // KeyPreview is set, so Escape closes the box even while a button has focus. The
                // result is left as it was.
                Close();
            }
        }

        private void Button1_Click(object sender, EventArgs e)
        {
            // Each button handler records its own value before Close, so ShowMsg reads that value
            // after ShowDialog returns.
            _MsgBoxResult = eMsgBoxResult.Button1;
            Close();
        }

        private void Button2_Click(object sender, EventArgs e)
        {
            _MsgBoxResult = eMsgBoxResult.Button2;
            Close();
        }

        private void Button3_Click(object sender, EventArgs e)
        {
            _MsgBoxResult = eMsgBoxResult.Button3;
            Close();
        }

        private void Button4_Click(object sender, EventArgs e)
        {
            _MsgBoxResult = eMsgBoxResult.Button4;
            Close();
        }
    }
}
