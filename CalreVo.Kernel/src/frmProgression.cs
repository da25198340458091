/*
 * Shows a two-level progress window that other threads drive: a title, a state label, two progress
 * bars with percentage text and an optional cancel button. Every public setter and update method
 * checks InvokeRequired and marshals to the form's UI thread with Invoke. The constructor forces
 * handle creation so that Invoke works before the form is shown. A percentage of -1 hides a bar,
 * and the window height is recomputed when the second bar appears or hides. Updating bar 1 always
 * passes through bar 2's update, which repaints and pauses 100 ms. Cancellation is only a flag
 * that callers poll through ArretDemande.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;

namespace CalreVo.Kernel
{
    [DesignerGenerated]
    public class frmProgression : Form
    {
        private IContainer components;
        internal Label txt_PourcentageProgression2;

        internal ProgressBar bar_Progression2;

        internal Label txt_PourcentageProgression1;

        internal ProgressBar bar_Progression1;

        internal Label lbl_TexteEtat2;

        internal Label lbl_TexteEtat1;

        internal Label lbl_Etat;

        internal Label lbl_Titre;

        internal Button btn_Annuler;

        /// <summary>
        /// Set once f_Init_ScaleFactor has run, so f_Invoke_ModifierProgression2 computes the scale
        /// factors only on its first call after construction.
        /// </summary>
        private bool _ScaleOK;

        private bool _AfficherBoutonAnnuler;

        /// <summary>
        /// Set by the cancel button and never cleared here; the running work reads it through
        /// ArretDemande and must stop on its own.
        /// </summary>
        private bool _ArretDemande;

        /// <summary>
        /// Only element 0 is used: if present, it is signalled from Load so a waiting thread knows
        /// the form is up.
        /// </summary>
        public EventWaitHandle[] EventHandle;

        /// <summary>
        /// Becomes true in Load; f_MyClose waits on it so Close never runs before the form has
        /// loaded.
        /// </summary>
        private bool _blnLoaded;

        public Delegate_Attente_2args Delegate_Attente_Progression1;

        public Delegate_Attente_2args Delegate_Attente_Progression2;

        public Delegate_Attente Delegate_Attente_Fermer;

        internal ClaLocalisation _oLocal;

        /// <summary>
        /// Stays false during the constructor's first ModifierProgression calls, so
        /// f_Init_ScaleFactor skips them and the starting height uses a factor of 1.
        /// </summary>
        private bool _FormulaireCharge;

        [DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            try
            {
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

        [DebuggerStepThrough()]
        private void InitializeComponent()
        {
            txt_PourcentageProgression2 = new Label();
            txt_PourcentageProgression2.Click += new EventHandler(txt_PourcentageProgression2_Click);
            bar_Progression2 = new ProgressBar();
            bar_Progression2.Click += new EventHandler(bar_Progression2_Click);
            txt_PourcentageProgression1 = new Label();
            txt_PourcentageProgression1.Click += new EventHandler(txt_PourcentageProgression1_Click);
            bar_Progression1 = new ProgressBar();
            bar_Progression1.Click += new EventHandler(bar_Progression1_Click);
            lbl_TexteEtat2 = new Label();
            lbl_TexteEtat1 = new Label();
            lbl_Etat = new Label();
            lbl_Etat.Click += new EventHandler(lbl_Etat_Click);
            lbl_Titre = new Label();
            lbl_Titre.Click += new EventHandler(lbl_Titre_Click);
            btn_Annuler = new Button();
            btn_Annuler.Click += new EventHandler(btn_Annuler_Click);
            SuspendLayout();
            // 
            // txt_PourcentageProgression2
            // 
            txt_PourcentageProgression2.Location = new Point(114, 169);
            txt_PourcentageProgression2.Name = "txt_PourcentageProgression2";
            txt_PourcentageProgression2.Size = new Size(56, 16);
            txt_PourcentageProgression2.TabIndex = 17;
            txt_PourcentageProgression2.Text = "0 %";
            txt_PourcentageProgression2.TextAlign = ContentAlignment.TopCenter;
            // 
            // bar_Progression2
            // 
            bar_Progression2.Location = new Point(10, 151);
            bar_Progression2.Name = "bar_Progression2";
            bar_Progression2.Size = new Size(288, 16);
            bar_Progression2.Step = 1;
            bar_Progression2.TabIndex = 16;
            // 
            // txt_PourcentageProgression1
            // 
            txt_PourcentageProgression1.Location = new Point(114, 93);
            txt_PourcentageProgression1.Name = "txt_PourcentageProgression1";
            txt_PourcentageProgression1.Size = new Size(56, 16);
            txt_PourcentageProgression1.TabIndex = 15;
            txt_PourcentageProgression1.Text = "0 %";
            txt_PourcentageProgression1.TextAlign = ContentAlignment.TopCenter;
            // 
            // bar_Progression1
            // 
            bar_Progression1.Location = new Point(10, 74);
            bar_Progression1.Name = "bar_Progression1";
            bar_Progression1.Size = new Size(288, 16);
            bar_Progression1.Step = 1;
            bar_Progression1.TabIndex = 14;
            // 
            // lbl_TexteEtat2
            // 
            lbl_TexteEtat2.Location = new Point(48, 111);
            lbl_TexteEtat2.Name = "lbl_TexteEtat2";
            lbl_TexteEtat2.Size = new Size(232, 37);
            lbl_TexteEtat2.TabIndex = 12;
            lbl_TexteEtat2.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lbl_TexteEtat1
            // 
            lbl_TexteEtat1.Location = new Point(76, 34);
            lbl_TexteEtat1.Name = "lbl_TexteEtat1";
            lbl_TexteEtat1.Size = new Size(222, 37);
            lbl_TexteEtat1.TabIndex = 13;
            lbl_TexteEtat1.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lbl_Etat
            // 
            lbl_Etat.Location = new Point(12, 34);
            lbl_Etat.Name = "lbl_Etat";
            lbl_Etat.Size = new Size(58, 37);
            lbl_Etat.TabIndex = 11;
            lbl_Etat.Text = "Etat :";
            lbl_Etat.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lbl_Titre
            // 
            lbl_Titre.BackColor = SystemColors.ActiveCaption;
            lbl_Titre.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
            lbl_Titre.ForeColor = SystemColors.ActiveCaptionText;
            lbl_Titre.Location = new Point(7, 9);
            lbl_Titre.Name = "lbl_Titre";
            lbl_Titre.Size = new Size(291, 16);
            lbl_Titre.TabIndex = 18;
            lbl_Titre.Text = "xxx";
            lbl_Titre.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // btn_Annuler
            // 
            btn_Annuler.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            btn_Annuler.Location = new Point(103, 195);
            btn_Annuler.Name = "btn_Annuler";
            btn_Annuler.Size = new Size(94, 23);
            btn_Annuler.TabIndex = 19;
            btn_Annuler.Text = "Button1";
            btn_Annuler.UseVisualStyleBackColor = true;
            // 
            // frmProgression
            // 
            AutoScaleDimensions = new SizeF(6f, 13f);
            AutoScaleMode = AutoScaleMode.Font;
            BackColor = SystemColors.Control;
            ClientSize = new Size(310, 230);
            ControlBox = false;
            Controls.Add(btn_Annuler);
            Controls.Add(lbl_Titre);
            Controls.Add(txt_PourcentageProgression2);
            Controls.Add(bar_Progression2);
            Controls.Add(txt_PourcentageProgression1);
            Controls.Add(bar_Progression1);
            Controls.Add(lbl_TexteEtat2);
            Controls.Add(lbl_TexteEtat1);
            Controls.Add(lbl_Etat);
            DoubleBuffered = true;
            FormBorderStyle = FormBorderStyle.FixedSingle;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "frmProgression";
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterScreen;
            Load += frmProgression_Load;
            ResumeLayout(false);
        }

        /// <summary>
        /// Returns the window handle, reading it on the UI thread when called from another thread.
        /// </summary>
        public IntPtr getHandle()
        {
            if (InvokeRequired)
            {
                return (IntPtr)Invoke(new Func<IntPtr>(() =>
                {
                    return Handle;
                }));
            }
            else
            {
                return Handle;
            }
        }

        public bool ArretDemande
        {
            get
            {
                return _ArretDemande;
            }
        }

        /// <summary>
        /// Only records and shows the button; the new height takes effect the next time bar 2 is
        /// hidden or first shown in f_Invoke_ModifierProgression2.
        /// </summary>
        public bool AfficherBoutonAnnuler
        {
            get
            {
                return _AfficherBoutonAnnuler;
            }
            set
            {
                if (InvokeRequired)
                {
                    Invoke(new Action(() =>
                        {
                            _AfficherBoutonAnnuler = value;
                            btn_Annuler.Visible = value;
                        }));
                }
                else
                {
                    _AfficherBoutonAnnuler = value;
                    btn_Annuler.Visible = value;
                }
            }
        }

        /// <summary>
        /// A non-empty value is shown with " :" appended, for example "Copie" becomes "Copie :"; an
        /// empty value clears the label.
        /// </summary>
        public string EtatText
        {
            get
            {
                return lbl_Etat.Text;
            }
            set
            {
                if (InvokeRequired)
                {
                    Invoke(new Action(() =>
                        {
                            if (value.Length > 0)
                            {
                                lbl_Etat.Text = value + " :";
                            }
                            else
                            {
                                lbl_Etat.Text = "";
                            }
                        }));
                }
                else
                {
                    if (value.Length > 0)
                    {
                        lbl_Etat.Text = value + " :";
                    }
                    else
                    {
                        lbl_Etat.Text = "";
                    }
                }
            }
        }

        public string Titre
        {
            get
            {
                return lbl_Titre.Text;
            }
            set
            {
                if (InvokeRequired)
                {
                    Invoke(new Action(() =>
                        {
                            lbl_Titre.Text = value;
                        }));
                }
                else
                {
                    lbl_Titre.Text = value;
                }
            }
        }

        public Color Titre_BackColor
        {
            get
            {
                return lbl_Titre.BackColor;
            }
            set
            {
                if (InvokeRequired)
                {
                    Invoke(new Action(() =>
                        {
                            lbl_Titre.BackColor = value;
                        }));
                }
                else
                {
                    lbl_Titre.BackColor = value;
                }
            }
        }

        public Color Titre_ForeColor
        {
            get
            {
                return lbl_Titre.ForeColor;
            }
            set
            {
                if (InvokeRequired)
                {
                    Invoke(new Action(() =>
                        {
                            lbl_Titre.ForeColor = value;
                        }));
                }
                else
                {
                    lbl_Titre.ForeColor = value;
                }
            }
        }

        /// <summary>
        /// The getter reads bar 1 only; the setter applies the same style to both bars.
        /// </summary>
        public ProgressBarStyle ProgressBarStyle
        {
            get
            {
                return bar_Progression1.Style;
            }
            set
            {
                if (InvokeRequired)
                {
                    Invoke(new Action(() =>
                        {
                            bar_Progression1.Style = value;
                            bar_Progression2.Style = value;
                        }));
                }
                else
                {
                    bar_Progression1.Style = value;
                    bar_Progression2.Style = value;
                }
            }
        }

        /// <summary>
        /// Last value shown per bar, -1 meaning hidden; f_Invoke_ModifierProgression1 and 2 compare
        /// against it to detect when a bar changes between hidden and shown.
        /// </summary>
        private int _Pourcentage1 = -1;

        private int _pourcentage2 = -1;

        /// <summary>
        /// Start at 1 and are filled by SystemTools.SetScaleFactor; every height and offset is
        /// written at the 96-style design size and multiplied by these.
        /// </summary>
        private float _XScaleFactor = 1f;

        private float _YScaleFactor = 1f;

        public frmProgression()
        {
            InitializeComponent();
            // Both ModifierProgression calls pass -1 so the bars and their texts start hidden and
            // empty.
            TopLevel = true;
            lbl_Titre.Text = "";
            lbl_Etat.Text = "";
            ModifierProgression1(-1, "");
            ModifierProgression2(-1, "");
            _oLocal = new ClaLocalisation("calrevo.kernel.renbetec");
            btn_Annuler.Text = _oLocal.GetText(0, "_#0161", "Annuler");
            btn_Annuler.Visible = false;
            _ArretDemande = false;
            Delegate_Attente_Progression1 = new Delegate_Attente_2args(f_Delegate_Progression1);
            Delegate_Attente_Progression2 = new Delegate_Attente_2args(f_Delegate_Progression2);
            Delegate_Attente_Fermer = new Delegate_Attente(f_Delegate_Fermer);
            // Creating the handle here lets InvokeRequired and Invoke work from a worker thread
            // before Show is called.
            if (!IsHandleCreated)
            {
                CreateHandle();
            }
            _FormulaireCharge = true;
            _blnLoaded = false;
        }

        /// <summary>
        /// Load runs once the form is first shown; signalling EventHandle[0] releases a thread that
        /// waits for it before sending updates.
        /// </summary>
        private void frmProgression_Load(object sender, EventArgs e)
        {
            if (EventHandle != null)
            {
                EventHandle[0].Set();
            }
            _blnLoaded = true;
        }

        /// <summary>
        /// Target of Delegate_Attente_Fermer; the window has no control box, so this is the way it
        /// is closed from code.
        /// </summary>
        private void f_Delegate_Fermer()
        {
            if (InvokeRequired)
            {
                Invoke(new Action(() =>
                    {
                        f_MyClose();
                    }));
            }
            else
            {
                f_MyClose();
            }
        }

        /// <summary>
        /// Pumps messages until Load has run, so a close requested right after Show does not happen
        /// before Load sets the event and flag.
        /// </summary>
        private void f_MyClose()
        {
            while (!_blnLoaded)
            {
                Application.DoEvents();
            }
            Close();
        }

        /// <summary>
        /// Signatures for the public delegate fields: no arguments for closing, and a percentage
        /// plus a state text for each bar.
        /// </summary>
        public delegate void Delegate_Attente();
        public delegate void Delegate_Attente_2args(int arg1, string arg2);

        /// <summary>
        /// The int is cast to short before clamping; a value outside the short range wraps, so
        /// 70000 becomes 4464 and is then clamped to 100.
        /// </summary>
        private void f_Delegate_Progression1(int p_Pourcentage, string p_Etat)
        {
            ModifierProgression1((short)p_Pourcentage, p_Etat);
        }

        private void f_Delegate_Progression2(int p_Pourcentage, string p_Etat)
        {
            ModifierProgression2((short)p_Pourcentage, p_Etat);
        }

        /// <summary>
        /// Does nothing until the constructor has finished; after that it fills both scale factors
        /// from the form and marks them as computed.
        /// </summary>
        private void f_Init_ScaleFactor()
        {
            if (!_FormulaireCharge)
            {
                return;
            }

            Form v_Formulaire = this;
            SystemTools.SetScaleFactor(ref v_Formulaire, ref _XScaleFactor, ref _YScaleFactor);
            _ScaleOK = true;
        }

        /// <summary>
        /// Disposes the form on its UI thread, which also runs the Dispose(bool) override above.
        /// </summary>
        public void MyDispose()
        {
            if (InvokeRequired)
            {
                Invoke(new Action(() =>
                    {
                        base.Dispose();
                    }));
            }
            else
            {
                base.Dispose();
            }
        }

        public void ConfigurerMinimum()
        {
            if (InvokeRequired)
            {
                Invoke(new Action(() =>
                    {
                        f_Invoke_ConfigurerMinimum();
                    }));
            }
            else
            {
                f_Invoke_ConfigurerMinimum();
            }
        }

        /// <summary>
        /// Collapses the window to a title and a single bar: hides the state labels, moves bar 1 to
        /// 20 scaled pixels under the title with its percentage 3 pixels below, hides bar 2 and
        /// sets the height to 10 pixels past the percentage text.
        /// </summary>
        public void f_Invoke_ConfigurerMinimum()
        {
            f_Init_ScaleFactor();
            lbl_Etat.Visible = false;
            lbl_TexteEtat1.Visible = false;
            bar_Progression1.Top = (int)Math.Round(lbl_Titre.Bottom + Conversion.Int(20f * _YScaleFactor));
            txt_PourcentageProgression1.Top = (int)Math.Round(bar_Progression1.Bottom + Conversion.Int(3f * _YScaleFactor));
            bar_Progression1.Value = 0;
            lbl_TexteEtat1.Text = "";
            lbl_TexteEtat1.Text = "";
            bar_Progression2.Visible = false;
            bar_Progression2.Value = 0;
            lbl_TexteEtat2.Text = "";
            txt_PourcentageProgression2.Text = "";
            btn_Annuler.Visible = false;
            _AfficherBoutonAnnuler = false;
            _pourcentage2 = -1;
            Height = (int)Math.Round(txt_PourcentageProgression1.Bottom + Conversion.Int(10f * _YScaleFactor));
        }

        /// <summary>
        /// Thread-safe entry point; -1 hides bar 1, and values are clamped to the range 0 to 100.
        /// </summary>
        public void ModifierProgression1(short p_Pourcentage, string p_Etat = "")
        {
            if (InvokeRequired)
            {
                Invoke(new Action(() =>
                    {
                        f_Invoke_ModifierProgression1(p_Pourcentage, p_Etat);
                    }));
            }
            else
            {
                f_Invoke_ModifierProgression1(p_Pourcentage, p_Etat);
            }
        }

        /// <summary>
        /// Clamping maps anything above 100 to 100 and anything below -1 to 0, so -5 shows as 0 %
        /// while -1 hides the bar.
        /// </summary>
        public void f_Invoke_ModifierProgression1(short p_Pourcentage, string p_Etat = "")
        {
            if (p_Pourcentage > 100)
            {
                p_Pourcentage = 100;
            }
            if (p_Pourcentage < -1)
            {
                p_Pourcentage = 0;
            }
            if (p_Pourcentage == -1)
            {
                bar_Progression1.Visible = false;
                bar_Progression1.Value = 0;
                lbl_TexteEtat1.Text = "";
                txt_PourcentageProgression1.Text = "";
            }
            else
            {
                // Visibility is only switched on when the bar was hidden before, so repeated
                // updates do not touch it.
                if (_Pourcentage1 == -1)
                {
                    bar_Progression1.Visible = true;
                }
                lbl_TexteEtat1.Text = p_Etat;
                bar_Progression1.Value = p_Pourcentage;
                txt_PourcentageProgression1.Text = Conversions.ToString(p_Pourcentage) + " %";
            }

            _Pourcentage1 = p_Pourcentage;
            // Every bar 1 update also goes through bar 2: if bar 2 is shown it is reset to 0 with
            // empty text, otherwise it stays hidden, and that call does the repaint.
            if (_pourcentage2 > -1)
            {
                ModifierProgression2(0);
            }
            else
            {
                ModifierProgression2(-1);
            }
        }

        public void ModifierProgression2(short p_Pourcentage, string p_Etat = "")
        {
            if (InvokeRequired)
            {
                Invoke(new Action(() =>
                    {
                        f_Invoke_ModifierProgression2(p_Pourcentage, p_Etat);
                    }));
            }
            else
            {
                f_Invoke_ModifierProgression2(p_Pourcentage, p_Etat);
            }
        }

        /// <summary>
        /// Applies the same clamping as bar 1, then sets the height only when bar 2 changes between
        /// hidden and shown.
        /// </summary>
        public void f_Invoke_ModifierProgression2(short p_Pourcentage, string p_Etat)
        {
            if (p_Pourcentage > 100)
            {
                p_Pourcentage = 100;
            }
            if (p_Pourcentage < -1)
            {
                p_Pourcentage = 0;
            }
            // The first call after construction computes the scale factors here, so heights from
            // then on use the real display scale.
            if (!_ScaleOK)
            {
                f_Init_ScaleFactor();
            }
            if (p_Pourcentage == -1)
            {
                bar_Progression2.Visible = false;
                bar_Progression2.Value = 0;
                lbl_TexteEtat2.Text = "";
                txt_PourcentageProgression2.Text = "";
                // Heights are floored after scaling: with a Y factor of 1.25, 117 gives 146.25 and
                // becomes 146, and 163 gives 203.
                if (_AfficherBoutonAnnuler)
                {
                    Height = (int)Math.Round(Conversion.Int(163f * _YScaleFactor));
                }
                else
                {
                    Height = (int)Math.Round(Conversion.Int(117f * _YScaleFactor));
                }
            }
            else
            {
                // Only on the change from hidden to shown is the window enlarged to 192, or 238
                // with the cancel button, before the bar is made visible.
                if (_pourcentage2 == -1)
                {
                    if (_AfficherBoutonAnnuler)
                    {
                        Height = (int)Math.Round(Conversion.Int(238f * _YScaleFactor));
                    }
                    else
                    {
                        Height = (int)Math.Round(Conversion.Int(192f * _YScaleFactor));
                    }
                    bar_Progression2.Visible = true;
                }
                lbl_TexteEtat2.Text = p_Etat;
                bar_Progression2.Value = p_Pourcentage;
                txt_PourcentageProgression2.Text = Conversions.ToString(p_Pourcentage) + " %";
            }
            _pourcentage2 = p_Pourcentage;
            // Repaints at once because the caller's work keeps the message loop busy; the sleep
            // then blocks the UI thread for 100 ms on every update of either bar.
            bar_Progression1.Refresh();
            bar_Progression2.Refresh();
            Refresh();
            Thread.Sleep(100);
        }

        /// <summary>
        /// Disabling the button keeps the request to one; bar 1 keeps its value but shows the
        /// localized cancelling text before the flag is raised for the caller to poll.
        /// </summary>
        private void btn_Annuler_Click(object sender, EventArgs e)
        {
            btn_Annuler.Enabled = false;
            ModifierProgression1(Conversions.ToShort(bar_Progression1.Value), _oLocal.GetText(0, "_#0249", "Annulation en cours") + "...");
            _ArretDemande = true;
        }

        private void lbl_Etat_Click(object sender, EventArgs e)
        {
        }

        private void bar_Progression1_Click(object sender, EventArgs e)
        {
        }

        private void txt_PourcentageProgression1_Click(object sender, EventArgs e)
        {
        }

        private void bar_Progression2_Click(object sender, EventArgs e)
        {
        }

        private void txt_PourcentageProgression2_Click(object sender, EventArgs e)
        {
        }

        private void lbl_Titre_Click(object sender, EventArgs e)
        {
        }
    }
}
