using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.ComponentModel;
using System.Diagnostics;
using global::System.Data;
using global::System.Drawing;
using System.Drawing.Printing;
using global::System.IO;
using global::System.Runtime.InteropServices;
using global::System.Threading;
using global::System.Windows.Forms;
using global::System.Xml;
namespace CalreVo.Kernel
{
	[DesignerGenerated]
	public partial class frmPrintPreview : Form
	{
		[DebuggerNonUserCode]
		protected override void Dispose(bool disposing)
		{
			try
			{
				if (disposing && this.components != null)
				{
					this.components.Dispose();
				}
			}
			finally
			{
				base.Dispose(disposing);
			}
		}

		[DebuggerStepThrough]
		private void InitializeComponent()
		{
			this.components = new Container();
			ComponentResourceManager resources = new ComponentResourceManager(typeof(frmPrintPreview));
			this.bar_Outils = new ToolBar();
			this.bar_Outils.ButtonClick += new ToolBarButtonClickEventHandler(this.bar_Outils_ButtonClick);
			this.btn_Imprimer = new ToolBarButton();
			this.btn_MiseEnPage = new ToolBarButton();
			this.bar_sep5 = new ToolBarButton();
			this.btn_Portrait = new ToolBarButton();
			this.btn_Paysage = new ToolBarButton();
			this.bar_sepAjuster = new ToolBarButton();
			this.btn_AjusterAucun = new ToolBarButton();
			this.btn_AjusterLargeur = new ToolBarButton();
			this.btn_AjusterPage = new ToolBarButton();
			this.bar_sep1 = new ToolBarButton();
			this.btn_Vue1Page = new ToolBarButton();
			this.btn_Vue2pages = new ToolBarButton();
			this.btn_Vue4pages = new ToolBarButton();
			this.btn_Vue6pages = new ToolBarButton();
			this.bar_sep2 = new ToolBarButton();
			this.btn_ZoomMoins = new ToolBarButton();
			this.btn_ZoomPlus = new ToolBarButton();
			this.bar_sep3 = new ToolBarButton();
			this.btn_NaviPrem = new ToolBarButton();
			this.btn_NaviPrec = new ToolBarButton();
			this.btn_NaviSuiv = new ToolBarButton();
			this.btn_NaviDern = new ToolBarButton();
			this.bar_sep4 = new ToolBarButton();
			this.btn_Quitter = new ToolBarButton();
			this.ima_Outils = new ImageList(this.components);
			this.bar_Status = new StatusBar();
			this.bpan_Pages = new StatusBarPanel();
			this.bpan_Zoom = new StatusBarPanel();
			((ISupportInitialize)this.bpan_Pages).BeginInit();
			((ISupportInitialize)this.bpan_Zoom).BeginInit();
			base.SuspendLayout();
			this.bar_Outils.Appearance = ToolBarAppearance.Flat;
			this.bar_Outils.AutoSize = false;
			this.bar_Outils.Buttons.AddRange(new ToolBarButton[]
			{
				this.btn_Imprimer,
				this.btn_MiseEnPage,
				this.bar_sep5,
				this.btn_Portrait,
				this.btn_Paysage,
				this.bar_sepAjuster,
				this.btn_AjusterAucun,
				this.btn_AjusterLargeur,
				this.btn_AjusterPage,
				this.bar_sep1,
				this.btn_Vue1Page,
				this.btn_Vue2pages,
				this.btn_Vue4pages,
				this.btn_Vue6pages,
				this.bar_sep2,
				this.btn_ZoomMoins,
				this.btn_ZoomPlus,
				this.bar_sep3,
				this.btn_NaviPrem,
				this.btn_NaviPrec,
				this.btn_NaviSuiv,
				this.btn_NaviDern,
				this.bar_sep4,
				this.btn_Quitter
			});
			this.bar_Outils.ButtonSize = new Size(22, 22);
			this.bar_Outils.DropDownArrows = true;
			this.bar_Outils.ImageList = this.ima_Outils;
			this.bar_Outils.Location = new Point(0, 0);
			this.bar_Outils.Name = "bar_Outils";
			this.bar_Outils.ShowToolTips = true;
			this.bar_Outils.Size = new Size(624, 28);
			this.bar_Outils.TabIndex = 0;
			this.btn_Imprimer.ImageIndex = 5;
			this.btn_Imprimer.Name = "btn_Imprimer";
			this.btn_MiseEnPage.ImageIndex = 12;
			this.btn_MiseEnPage.Name = "btn_MiseEnPage";
			this.bar_sep5.Name = "bar_sep5";
			this.bar_sep5.Style = ToolBarButtonStyle.Separator;
			this.btn_Portrait.ImageIndex = 13;
			this.btn_Portrait.Name = "btn_Portrait";
			this.btn_Portrait.Style = ToolBarButtonStyle.ToggleButton;
			this.btn_Paysage.ImageIndex = 14;
			this.btn_Paysage.Name = "btn_Paysage";
			this.btn_Paysage.Style = ToolBarButtonStyle.ToggleButton;
			this.bar_sepAjuster.Name = "bar_sepAjuster";
			this.bar_sepAjuster.Style = ToolBarButtonStyle.Separator;
			this.btn_AjusterAucun.ImageIndex = 15;
			this.btn_AjusterAucun.Name = "btn_AjusterAucun";
			this.btn_AjusterAucun.Style = ToolBarButtonStyle.ToggleButton;
			this.btn_AjusterLargeur.ImageIndex = 16;
			this.btn_AjusterLargeur.Name = "btn_AjusterLargeur";
			this.btn_AjusterLargeur.Style = ToolBarButtonStyle.ToggleButton;
			this.btn_AjusterPage.ImageIndex = 17;
			this.btn_AjusterPage.Name = "btn_AjusterPage";
			this.btn_AjusterPage.Style = ToolBarButtonStyle.ToggleButton;
			this.bar_sep1.Name = "bar_sep1";
			this.bar_sep1.Style = ToolBarButtonStyle.Separator;
			this.btn_Vue1Page.ImageIndex = 8;
			this.btn_Vue1Page.Name = "btn_Vue1Page";
			this.btn_Vue1Page.Style = ToolBarButtonStyle.ToggleButton;
			this.btn_Vue2pages.ImageIndex = 9;
			this.btn_Vue2pages.Name = "btn_Vue2pages";
			this.btn_Vue2pages.Style = ToolBarButtonStyle.ToggleButton;
			this.btn_Vue4pages.ImageIndex = 10;
			this.btn_Vue4pages.Name = "btn_Vue4pages";
			this.btn_Vue4pages.Style = ToolBarButtonStyle.ToggleButton;
			this.btn_Vue6pages.ImageIndex = 11;
			this.btn_Vue6pages.Name = "btn_Vue6pages";
			this.btn_Vue6pages.Style = ToolBarButtonStyle.ToggleButton;
			this.bar_sep2.Name = "bar_sep2";
			this.bar_sep2.Style = ToolBarButtonStyle.Separator;
			this.btn_ZoomMoins.ImageIndex = 7;
			this.btn_ZoomMoins.Name = "btn_ZoomMoins";
			this.btn_ZoomPlus.ImageIndex = 6;
			this.btn_ZoomPlus.Name = "btn_ZoomPlus";
			this.bar_sep3.Name = "bar_sep3";
			this.bar_sep3.Style = ToolBarButtonStyle.Separator;
			this.btn_NaviPrem.ImageIndex = 0;
			this.btn_NaviPrem.Name = "btn_NaviPrem";
			this.btn_NaviPrec.ImageIndex = 1;
			this.btn_NaviPrec.Name = "btn_NaviPrec";
			this.btn_NaviSuiv.ImageIndex = 2;
			this.btn_NaviSuiv.Name = "btn_NaviSuiv";
			this.btn_NaviDern.ImageIndex = 3;
			this.btn_NaviDern.Name = "btn_NaviDern";
			this.bar_sep4.Name = "bar_sep4";
			this.bar_sep4.Style = ToolBarButtonStyle.Separator;
			this.btn_Quitter.ImageIndex = 4;
			this.btn_Quitter.Name = "btn_Quitter";
			this.ima_Outils.ImageStream = (ImageListStreamer)resources.GetObject("ima_Outils.ImageStream");
			this.ima_Outils.TransparentColor = Color.Transparent;
			this.ima_Outils.Images.SetKeyName(0, "");
			this.ima_Outils.Images.SetKeyName(1, "");
			this.ima_Outils.Images.SetKeyName(2, "");
			this.ima_Outils.Images.SetKeyName(3, "");
			this.ima_Outils.Images.SetKeyName(4, "");
			this.ima_Outils.Images.SetKeyName(5, "");
			this.ima_Outils.Images.SetKeyName(6, "");
			this.ima_Outils.Images.SetKeyName(7, "");
			this.ima_Outils.Images.SetKeyName(8, "");
			this.ima_Outils.Images.SetKeyName(9, "");
			this.ima_Outils.Images.SetKeyName(10, "");
			this.ima_Outils.Images.SetKeyName(11, "");
			this.ima_Outils.Images.SetKeyName(12, "");
			this.ima_Outils.Images.SetKeyName(13, "");
			this.ima_Outils.Images.SetKeyName(14, "");
			this.ima_Outils.Images.SetKeyName(15, "Impression_Modele16.ico");
			this.ima_Outils.Images.SetKeyName(16, "AjusterLargeur16.ico");
			this.ima_Outils.Images.SetKeyName(17, "AjusterPage16.ico");
			this.bar_Status.Location = new Point(0, 360);
			this.bar_Status.Name = "bar_Status";
			this.bar_Status.Panels.AddRange(new StatusBarPanel[]
			{
				this.bpan_Pages,
				this.bpan_Zoom
			});
			this.bar_Status.ShowPanels = true;
			this.bar_Status.Size = new Size(624, 22);
			this.bar_Status.TabIndex = 2;
			this.bpan_Pages.AutoSize = StatusBarPanelAutoSize.Spring;
			this.bpan_Pages.Name = "bpan_Pages";
			this.bpan_Pages.Width = 303;
			this.bpan_Zoom.AutoSize = StatusBarPanelAutoSize.Spring;
			this.bpan_Zoom.Name = "bpan_Zoom";
			this.bpan_Zoom.Width = 303;
			base.AutoScaleBaseSize = new Size(5, 13);
			base.ClientSize = new Size(624, 382);
			base.Controls.Add(this.bar_Status);
			base.Controls.Add(this.bar_Outils);
			base.KeyPreview = true;
			base.Name = "frmPrintPreview";
			base.ShowInTaskbar = false;
			base.WindowState = FormWindowState.Maximized;
			((ISupportInitialize)this.bpan_Pages).EndInit();
			((ISupportInitialize)this.bpan_Zoom).EndInit();
			base.ResumeLayout(false);
		}

		private IContainer components;

		internal ToolBar bar_Outils;

		internal StatusBar bar_Status;

		internal ImageList ima_Outils;

		internal ToolBarButton btn_Vue1Page;

		internal ToolBarButton btn_Vue2pages;

		internal ToolBarButton btn_Vue4pages;

		internal ToolBarButton btn_Vue6pages;

		internal ToolBarButton btn_ZoomMoins;

		internal ToolBarButton btn_ZoomPlus;

		internal ToolBarButton bar_sep2;

		internal ToolBarButton btn_Imprimer;

		internal ToolBarButton btn_MiseEnPage;

		internal ToolBarButton btn_Quitter;

		internal ToolBarButton bar_sep3;

		internal StatusBarPanel bpan_Pages;

		internal StatusBarPanel bpan_Zoom;

		internal ToolBarButton bar_sep4;

		internal ToolBarButton btn_Portrait;

		internal ToolBarButton btn_Paysage;

		internal ToolBarButton bar_sep5;

		internal ToolBarButton btn_NaviPrem;

		internal ToolBarButton btn_NaviPrec;

		internal ToolBarButton btn_NaviSuiv;

		internal ToolBarButton btn_NaviDern;

		internal ToolBarButton btn_AjusterLargeur;

		internal ToolBarButton btn_AjusterPage;

		internal ToolBarButton bar_sep6;

		internal ToolBarButton bar_sepAjuster;

		internal ToolBarButton bar_sep1;

		internal ToolBarButton btn_AjusterAucun;
	}
}
