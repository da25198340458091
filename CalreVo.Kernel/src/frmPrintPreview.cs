/*
 * Wraps a PrintPreviewControl in a toolbar-driven preview window for a PrintDocument supplied by
 * the caller. Formulaire_Configurer must be called first to attach the document; toolbar clicks
 * are routed by button position to handlers for view layout, zoom, navigation, orientation, fit
 * mode, page setup and printing. Any handler that changes page settings or fit mode replaces the
 * preview control, raises OnReBuild so subscribers can regenerate content, and resets _PageCount
 * to 0. The next status refresh then asks GetPageCount for a fresh total. Closing sets
 * DialogResult to OK only after a successful print, and to Abort otherwise.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing.Printing;
using Microsoft.VisualBasic;

namespace CalreVo.Kernel
{

    public partial class frmPrintPreview
    {
        /// <summary>
        /// Raised before any preview or print pass that needs the document content produced again,
        /// after orientation, fit mode or page settings change and just before printing.
        /// </summary>
        public delegate void OnReBuildEventHandler();
        public event OnReBuildEventHandler OnReBuild;
        /// <summary>
        /// Subscribers write the document's total page count into the ref argument; leaving it at 0
        /// means the total is unknown.
        /// </summary>
        public delegate void GetPageCountEventHandler(ref int PageCount);
        public event GetPageCountEventHandler GetPageCount;
        /// <summary>
        /// Zero means the total is not known yet, and Preview_Afficher_NumPage then queries
        /// GetPageCount; handlers that change layout set it back to 0.
        /// </summary>
        private int _PageCount;
        public int PageCount
        {
            get
            {
                return _PageCount;
            }

            set
            {
                _PageCount = value;
            }
        }

        /// <summary>
        /// Reflects the fit button that is pressed; it is forced to None when the fit buttons are
        /// hidden.
        /// </summary>
        private ePrintAdjustment _PrintAdjustment;

        public ePrintAdjustment PrintAdjustment
        {
            get
            {
                return _PrintAdjustment;
            }

            set
            {
                _PrintAdjustment = value;
            }
        }

        /// <summary>
        /// Must be set before Formulaire_Configurer, which reads it to show or hide the three fit
        /// buttons and their separator.
        /// </summary>
        private bool _AdjustmentVisible;
        public bool AdjustmentVisible
        {
            get
            {
                return _AdjustmentVisible;
            }

            set
            {
                _AdjustmentVisible = value;
            }
        }

        /// <summary>
        /// Zoom steps in ascending order; _IdxZoom indexes into them, so index 3 is 100% and the
        /// upper bound is 8 (500%).
        /// </summary>
        private readonly double[] _Zoom = { 0.25D, 0.5D, 0.75D, 1d, 1.25D, 1.5D, 2d, 3d, 5d };
        private int _IdxZoom;
        /// <summary>
        /// Pages shown at once (1, 2, 4 or 6); it is also the step used by previous/next
        /// navigation.
        /// </summary>
        private int _NbPagesParVue;
        private bool _Btn_OK_clic;
        private bool _Btn_Escape_clic;
        private PrintPreviewControl ctl_Preview;

        /// <summary>
        /// The designer controls must exist before Formulaire_Initialiser, which sets their
        /// tooltips and builds the preview control.
        /// </summary>
        public frmPrintPreview() : base()
        {
            InitializeComponent();
            this.Formulaire_Initialiser();
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Escape)
            {
                _Btn_Escape_clic = true;
                this.Close();
            }
        }

        /// <summary>
        /// OK is set only when a print succeeded via the print button; Escape, the quit button or
        /// any other close yields Abort.
        /// </summary>
        protected override void OnClosing(CancelEventArgs e)
        {
            if (_Btn_OK_clic)
            {
                this.DialogResult = DialogResult.OK;
            }
            else
            {
                this.DialogResult = DialogResult.Abort;
            }
        }

        private ClaLocalisation _Local;
        private void Formulaire_Initialiser()
        {
            _Local = new ClaLocalisation("calrevo.kernel.renbetec");
            Formulaire_Creer_Controle_Preview();
            Formulaire_Localiser();
            // Starts in single-page view, which also sets zoom to 100% and fills the status bar.
            Preview_Changer_Vue(1);
        }

        private void Formulaire_Localiser()
        {
            // Each GetText call passes a numeric category, a key and a French default text.
            this.Text = _Local.GetText((short)0, "_#0119", "Aperçu avant impression");
            btn_Imprimer.ToolTipText = _Local.GetText((short)0, "_#0126", "Imprimer");
            btn_MiseEnPage.ToolTipText = _Local.GetText((short)0, "_#0127", "Mise en page");
            btn_Portrait.ToolTipText = _Local.GetText((short)0, "_#0130", "Orientation Portrait");
            btn_Paysage.ToolTipText = _Local.GetText((short)0, "_#0131", "Orientation Paysage");
            btn_AjusterAucun.ToolTipText = _Local.GetText((short)0, "_#0022", "Sans ajustement");
            btn_AjusterLargeur.ToolTipText = _Local.GetText((short)0, "_#0044", "Ajuster à la largeur de la page");
            btn_AjusterPage.ToolTipText = _Local.GetText((short)0, "_#0051", "Ajuster sur une page unique");
            btn_Vue1Page.ToolTipText = _Local.GetText((short)0, "_#0143", "Voir 1 page à la fois");
            btn_Vue2pages.ToolTipText = _Local.GetText((short)0, "_#0144", "Voir 2 pages à la fois");
            btn_Vue4pages.ToolTipText = _Local.GetText((short)0, "_#0146", "Voir 4 pages à la fois");
            btn_Vue6pages.ToolTipText = _Local.GetText((short)0, "_#0148", "Voir 6 pages à la fois");
            btn_ZoomMoins.ToolTipText = _Local.GetText((short)0, "_#0149", "Réduire l'échelle de l'aperçu");
            btn_ZoomPlus.ToolTipText = _Local.GetText((short)0, "_#0150", "Augmenter l'échelle de l'aperçu");
            btn_NaviPrem.ToolTipText = _Local.GetText((short)0, "_#0151", "Aller à la première page");
            btn_NaviPrec.ToolTipText = _Local.GetText((short)0, "_#0152", "Aller à la page précédente");
            btn_NaviSuiv.ToolTipText = _Local.GetText((short)0, "_#0169", "Aller à la page suivante");
            btn_NaviDern.ToolTipText = _Local.GetText((short)0, "_#0175", "Aller à la dernière page");
            btn_Quitter.ToolTipText = _Local.GetText((short)0, "_#0005", "Fermer");
        }

        private PrintDocument _Document;

        /// <summary>
        /// Call this before showing the form; orientation buttons read _Document, so an unset
        /// document fails here or in later handlers.
        /// </summary>
        public void Formulaire_Configurer(ref PrintDocument p_Document)
        {
            _PageCount = 0;
            _Document = p_Document;
            ctl_Preview.Document = _Document;
            // Each newly attached document starts its preview at the first page.
            ctl_Preview.StartPage = 0;
            Preview_Configurer_Orientation();
            if (_AdjustmentVisible)
            {
                btn_AjusterAucun.Visible = true;
                btn_AjusterLargeur.Visible = true;
                btn_AjusterPage.Visible = true;
                bar_sepAjuster.Visible = true;
                // Pushes the fit button that matches the PrintAdjustment value set by the caller.
                Preview_Configurer_Ajustement();
            }
            else
            {
                btn_AjusterAucun.Visible = false;
                btn_AjusterLargeur.Visible = false;
                btn_AjusterPage.Visible = false;
                bar_sepAjuster.Visible = false;
                // With the fit buttons hidden, None is stored so callers reading PrintAdjustment
                // see no fit mode in effect.
                _PrintAdjustment = ePrintAdjustment.None;
            }
        }

        /// <summary>
        /// Replaces the preview control with a new one carrying over the rows, columns and zoom of
        /// the old one, so the layout survives while the document is previewed again from scratch.
        /// </summary>
        private void Formulaire_Creer_Controle_Preview()
        {
            int LigneCount = 1;
            int ColonneCount = 1;
            double ZoomFactor = 1D;
            if (ctl_Preview != null)
            {
                LigneCount = ctl_Preview.Rows;
                ColonneCount = ctl_Preview.Columns;
                ZoomFactor = ctl_Preview.Zoom;
                // The old control is only removed from Controls here, not disposed.
                this.Controls.Remove(ctl_Preview);
            }

            ctl_Preview = new PrintPreviewControl();
            ref var withBlock = ref ctl_Preview;
            withBlock.Name = "ctl_Preview";
            withBlock.TabIndex = 1;
            withBlock.AutoZoom = false;
            // Position and size are placeholders; Dock Fill below makes the control fill the space
            // left by the toolbar and status bar.
            withBlock.Location = new System.Drawing.Point(0, 28);
            withBlock.Size = new System.Drawing.Size(624, 332);
            withBlock.Rows = LigneCount;
            withBlock.Columns = ColonneCount;
            withBlock.Zoom = ZoomFactor;
            this.Controls.Add(ctl_Preview);
            // Brought to front before docking so it takes the remaining client area instead of
            // sliding under the toolbar or status bar.
            ctl_Preview.BringToFront();
            ctl_Preview.Dock = DockStyle.Fill;
        }

        protected override void OnActivated(System.EventArgs e)
        {
            // Refreshes the page counter each time the form gets focus, which also retries
            // GetPageCount while the total is still 0.
            Preview_Afficher_NumPage();
            bar_Outils.Focus();
        }

        /// <summary>
        /// Each constant is a position in bar_Outils.Buttons as added by the designer; separators
        /// fill positions 2, 5, 9, 14, 17 and 22, so reordering toolbar buttons requires updating
        /// these values.
        /// </summary>
        private const short _cIndex_Btn_Imprimer = 0;
        private const short _cIndex_Btn_MiseEnPage = 1;
        private const short _cIndex_Btn_Portrait = 3;
        private const short _cIndex_Btn_Paysage = 4;
        private const short _cIndex_Btn_AjustAucun = 6;
        private const short _cIndex_Btn_AjustLargeur = 7;
        private const short _cIndex_Btn_AjustPage = 8;
        private const short _cIndex_Btn_Vue1Page = 10;
        private const short _cIndex_Btn_Vue2Pages = 11;
        private const short _cIndex_Btn_Vue4Pages = 12;
        private const short _cIndex_Btn_Vue6Pages = 13;
        private const short _cIndex_Btn_ZoomMoins = 15;
        private const short _cIndex_Btn_ZoomPlus = 16;
        private const short _cIndex_Btn_NavPrem = 18;
        private const short _cIndex_Btn_NavPrec = 19;
        private const short _cIndex_Btn_NavSuiv = 20;
        private const short _cIndex_Btn_NavDern = 21;
        private const short _cIndex_Btn_Quitter = 23;
        /// <summary>
        /// Sets the page grid and a default zoom for the layout: one page at index 3 (100%), two
        /// pages at index 2 (75%), four or six at index 1 (50%). Any other count clears all four
        /// view buttons and leaves the grid and zoom unchanged.
        /// </summary>
        private void Preview_Changer_Vue(int p_Nb_Pages)
        {
            _NbPagesParVue = p_Nb_Pages;
            btn_Vue1Page.Pushed = false;
            btn_Vue2pages.Pushed = false;
            btn_Vue4pages.Pushed = false;
            btn_Vue6pages.Pushed = false;
            switch (p_Nb_Pages)
            {
                case 1:
                    ctl_Preview.Rows = 1;
                    ctl_Preview.Columns = 1;
                    btn_Vue1Page.Pushed = true;
                    Preview_Changer_Zoom(3);
                    break;
                case 2:
                    ctl_Preview.Rows = 1;
                    ctl_Preview.Columns = 2;
                    btn_Vue2pages.Pushed = true;
                    Preview_Changer_Zoom(2);
                    break;
                case 4:
                    ctl_Preview.Rows = 2;
                    ctl_Preview.Columns = 2;
                    btn_Vue4pages.Pushed = true;
                    Preview_Changer_Zoom(1);
                    break;
                case 6:
                    ctl_Preview.Rows = 2;
                    ctl_Preview.Columns = 3;
                    btn_Vue6pages.Pushed = true;
                    Preview_Changer_Zoom(1);
                    break;
            }
            Preview_Afficher_NumPage();
        }

        /// <summary>
        /// Accepts -99 to step down one zoom level, 99 to step up, or any other value as an
        /// absolute index into _Zoom, so callers must pass 0 to 8.
        /// </summary>
        private void Preview_Changer_Zoom(int p_Value)
        {
            var ctl = ctl_Preview;
            switch (p_Value)
            {
                case -99:
                    {
                        // Stepping stops at the ends: at index 0, -99 leaves the zoom at 25%.
                        if (_IdxZoom > 0)
                        {
                            _IdxZoom -= 1;
                        }

                        break;
                    }

                case 99:
                    {
                        if (_IdxZoom < _Zoom.GetUpperBound(0))
                        {
                            _IdxZoom += 1;
                        }

                        break;
                    }

                default:
                    {
                        _IdxZoom = p_Value;
                        break;
                    }
            }
            ctl.Zoom = _Zoom[_IdxZoom];
            // For example index 4 shows 1.25 × 100 as "125 %" after the localized label.
            bpan_Zoom.Text = _Local.GetText((short)0, "_#0176", "Echelle") + " : " + (ctl.Zoom * 100D).ToString() + " %";
            // Each zoom button is disabled at its end of the scale, so a click can never step past
            // it.
            btn_ZoomMoins.Enabled = _IdxZoom > 0;
            btn_ZoomPlus.Enabled = _IdxZoom < _Zoom.GetUpperBound(0);
        }

        private void Preview_Changer_Orientation(bool p_Paysage)
        {
            // The control is replaced before the document changes so the new orientation is
            // rendered by a fresh preview.
            Formulaire_Creer_Controle_Preview();
            _Document.DefaultPageSettings.Landscape = p_Paysage;
            OnReBuild?.Invoke();
            // The old total no longer applies after a rebuild, so it is cleared and queried again
            // by the refresh below.
            _PageCount = 0;
            ctl_Preview.Document = _Document;
            Preview_Configurer_Orientation();
            Preview_Afficher_NumPage();
        }

        /// <summary>
        /// Page fit wins over width fit when both flags are true; with neither, no fit mode is
        /// used. The new mode is stored before OnReBuild so subscribers can read PrintAdjustment
        /// while rebuilding.
        /// </summary>
        private void Preview_Ajuster(bool p_WidthAdjustment, bool p_PageAdjustment)
        {
            Formulaire_Creer_Controle_Preview();
            if (p_PageAdjustment)
            {
                _PrintAdjustment = ePrintAdjustment.Page;
            }
            else if (p_WidthAdjustment)
            {
                _PrintAdjustment = ePrintAdjustment.Width;
            }
            else
            {
                _PrintAdjustment = ePrintAdjustment.None;
            }

            OnReBuild?.Invoke();
            _PageCount = 0;
            ctl_Preview.Document = _Document;
            Preview_Configurer_Ajustement();
            Preview_Afficher_NumPage();
        }

        private void Preview_Configurer_Orientation()
        {
            btn_Portrait.Pushed = !_Document.DefaultPageSettings.Landscape;
            btn_Paysage.Pushed = _Document.DefaultPageSettings.Landscape;
        }

        private void Preview_Configurer_Ajustement()
        {
            if (_PrintAdjustment == ePrintAdjustment.Page)
            {
                btn_AjusterAucun.Pushed = false;
                btn_AjusterPage.Pushed = true;
                btn_AjusterLargeur.Pushed = false;
            }
            else if (_PrintAdjustment == ePrintAdjustment.Width)
            {
                btn_AjusterAucun.Pushed = false;
                btn_AjusterPage.Pushed = false;
                btn_AjusterLargeur.Pushed = true;
            }
            else
            {
                btn_AjusterAucun.Pushed = true;
                btn_AjusterPage.Pushed = false;
                btn_AjusterLargeur.Pushed = false;
            }
        }

        /// <summary>
        /// Shows "Page n" or "Pages n to m" plus " / total" when known, and enables navigation.
        /// Example: StartPage 4, four pages per view, total 6 gives end min(6, 8) = 6, text "Pages
        /// 5 à 6 / 6", and next/last disabled because 6 &lt; 6 is false.
        /// </summary>
        private void Preview_Afficher_NumPage()
        {
            int PageFin;
            if (_PageCount == 0)
            {
                // The handler receives the current value through the ref argument, so a subscriber
                // that sets nothing leaves it at 0.
                int tmpPageCount = PageCount;
                GetPageCount?.Invoke(ref tmpPageCount);
                PageCount = tmpPageCount;
                // Processes pending window messages after the query, before the status bar and
                // buttons are updated.
                Application.DoEvents();
            }

            if (_NbPagesParVue == 1)
            {
                bpan_Pages.Text = _Local.GetText((short)0, "_#0177", "Page %1", Convert.ToString(ctl_Preview.StartPage + 1));
                // In single-page view the end page is not clamped to the total.
                PageFin = ctl_Preview.StartPage + 1;
            }
            else
            {
                PageFin = ctl_Preview.StartPage + _NbPagesParVue;
                if (_PageCount > 0)
                {
                    PageFin = Math.Min(_PageCount, PageFin);
                }

                bpan_Pages.Text = _Local.GetText((short)0, "_#0178", "Pages %1 à %2", Convert.ToString(ctl_Preview.StartPage + 1), Convert.ToString(PageFin));
            }

            if (_PageCount > 0)
            {
                bpan_Pages.Text += " / " + Convert.ToString(_PageCount);
            }

            btn_NaviPrec.Enabled = ctl_Preview.StartPage > 0;
            // While the total is unknown (0), next stays enabled so the user can still move
            // forward.
            btn_NaviSuiv.Enabled = PageFin < _PageCount | _PageCount == 0;
            // First and last simply follow previous and next, since they apply at the same
            // boundaries.
            btn_NaviPrem.Enabled = btn_NaviPrec.Enabled;
            btn_NaviDern.Enabled = btn_NaviSuiv.Enabled;
        }

        /// <summary>
        /// Returns true when the print dialog was confirmed and the rebuild and Print complete. A
        /// failure there is shown to the user and returns false. OnReBuild runs first so subscribers
        /// prepare content for a new print pass.
        /// </summary>
        public bool Impression_Lancer()
        {
            PrintDialog VBS_PrintDialog_Perso = new PrintDialog();
            VBS_PrintDialog_Perso.Document = ctl_Preview.Document;
            DialogResult VBS_PrintDialog_Perso_Result;
            try
            {
                VBS_PrintDialog_Perso_Result = VBS_PrintDialog_Perso.ShowDialog(this);
            }
            catch (Exception Ex)
            {
                Interaction.MsgBox(Ex.Message, MsgBoxStyle.Information, "");
                VBS_PrintDialog_Perso.Dispose();
                return false;
            }
            // The dialog is disposed before its result is read; the result was already copied to a
            // local.
            VBS_PrintDialog_Perso.Dispose();
            if (VBS_PrintDialog_Perso_Result == DialogResult.OK)
            {
                try
                {
                    // Content is rebuilt before Print so the print pass regenerates pages rather
                    // than reusing the state left by the preview.
                    OnReBuild?.Invoke();
                    ctl_Preview.Document.Print();
                }
                catch (Exception Ex)
                {
                    Interaction.MsgBox(Ex.Message, MsgBoxStyle.Information, "");
                    return false;
                }

                return true;
            }

            return false;
        }

        /// <summary>
        /// Shows the page setup dialog on a copy of the document's settings, so cancelling or an
        /// exception leaves the document unchanged.
        /// </summary>
        public void Configurer_Impression()
        {
            PageSetupDialog VBS_PageSetupDialog_Perso = new PageSetupDialog();
            VBS_PageSetupDialog_Perso.PageSettings = (PageSettings)_Document.DefaultPageSettings.Clone();
            // The copied margins are converted from thousandths of an inch to hundredths of a
            // millimetre before being shown in the dialog.
            VBS_PageSetupDialog_Perso.PageSettings.Margins = PrinterUnitConvert.Convert(VBS_PageSetupDialog_Perso.PageSettings.Margins, PrinterUnit.ThousandthsOfAnInch, PrinterUnit.HundredthsOfAMillimeter);
            VBS_PageSetupDialog_Perso.AllowPrinter = true;
            try
            {
                if (VBS_PageSetupDialog_Perso.ShowDialog(this) == DialogResult.OK)
                {
                    // On OK the control is replaced and the settings copied back, then the same
                    // rebuild and page-count reset as for orientation follows; the orientation
                    // buttons are refreshed since the dialog can change orientation.
                    Formulaire_Creer_Controle_Preview();
                    _Document.DefaultPageSettings = (PageSettings)VBS_PageSetupDialog_Perso.PageSettings.Clone();
                    OnReBuild?.Invoke();
                    _PageCount = 0;
                    ctl_Preview.Document = _Document;
                    Preview_Configurer_Orientation();
                    Preview_Afficher_NumPage();
                }
            }
            catch (Exception Ex)
            {
                Interaction.MsgBox(Ex.Message, MsgBoxStyle.Information, "");
            }
            finally
            {
                VBS_PageSetupDialog_Perso.Dispose();
            }
        }
        private void bar_Outils_ButtonClick(object sender, ToolBarButtonClickEventArgs e)
        {
            // The case is chosen by the clicked button's position in the toolbar, matched against
            // the _cIndex constants above.
            switch (bar_Outils.Buttons.IndexOf(e.Button))
            {
                case _cIndex_Btn_Vue1Page:
                    {
                        Preview_Changer_Vue(1);
                        break;
                    }

                case _cIndex_Btn_Vue2Pages:
                    {
                        Preview_Changer_Vue(2);
                        break;
                    }

                case _cIndex_Btn_Vue4Pages:
                    {
                        Preview_Changer_Vue(4);
                        break;
                    }

                case _cIndex_Btn_Vue6Pages:
                    {
                        Preview_Changer_Vue(6);
                        break;
                    }

                case _cIndex_Btn_ZoomMoins:
                    {
                        Preview_Changer_Zoom(-99);
                        break;
                    }

                case _cIndex_Btn_ZoomPlus:
                    {
                        Preview_Changer_Zoom(99);
                        break;
                    }

                case _cIndex_Btn_MiseEnPage:
                    {
                        Configurer_Impression();
                        break;
                    }

                case _cIndex_Btn_Imprimer:
                    {
                        // The form closes only when printing succeeded; a cancelled dialog or a
                        // failed print keeps the preview open.
                        if (Impression_Lancer())
                        {
                            _Btn_OK_clic = true;
                            this.Close();
                        }

                        break;
                    }

                case _cIndex_Btn_Quitter:
                    {
                        _Btn_Escape_clic = true;
                        this.Close();
                        break;
                    }

                case _cIndex_Btn_NavPrem:
                    {
                        ctl_Preview.StartPage = 0;
                        Preview_Afficher_NumPage();
                        break;
                    }

                case _cIndex_Btn_NavPrec:
                    {
                        // Steps back by one view's worth of pages, clamped at the first page; for
                        // example StartPage 2 with 4 pages per view goes to 0.
                        ctl_Preview.StartPage = Math.Max(0, ctl_Preview.StartPage - _NbPagesParVue);
                        Preview_Afficher_NumPage();
                        break;
                    }

                case _cIndex_Btn_NavSuiv:
                    {
                        // No clamping here; the next/last buttons are disabled once the known
                        // total is reached.
                        ctl_Preview.StartPage += _NbPagesParVue;
                        Preview_Afficher_NumPage();
                        break;
                    }

                case _cIndex_Btn_NavDern:
                    {
                        // A deliberately large start page, relying on PrintPreviewControl to limit
                        // StartPage to the pages it has rendered.
                        ctl_Preview.StartPage = 9999;
                        Preview_Afficher_NumPage();
                        break;
                    }

                case _cIndex_Btn_Portrait:
                    {
                        Preview_Changer_Orientation(false);
                        break;
                    }

                case _cIndex_Btn_Paysage:
                    {
                        Preview_Changer_Orientation(true);
                        break;
                    }

                case _cIndex_Btn_AjustAucun:
                    {
                        Preview_Ajuster(false, false);
                        break;
                    }

                case _cIndex_Btn_AjustLargeur:
                    {
                        Preview_Ajuster(true, false);
                        break;
                    }

                case _cIndex_Btn_AjustPage:
                    {
                        Preview_Ajuster(false, true);
                        break;
                    }
            }
        }
    }
}
