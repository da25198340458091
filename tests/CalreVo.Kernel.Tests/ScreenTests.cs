/*
 * Shows each kernel screen for real and drives it from a WinForms timer whose ticks run on the
 * test thread inside the modal loop of ShowDialog. Piloter is the shared driver: it starts the
 * timer, calls the showing action, which blocks until the form closes, and then rethrows anything
 * the driving callback raised. Ctl finds a named control anywhere in a form. Invoquer calls
 * protected event raisers by reflection where there is no public way to click. f_Exception gives
 * the error screens an exception that has really been thrown.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Printing;
using System.Linq;
using System.Reflection;
using System.Threading.Tasks;
using System.Windows.Forms;
using CalreVo.Kernel;
using Xunit;

namespace CalreVo.Kernel.Tests
{
    /// <summary>
    /// Each kernel screen opened the way a caller opens it (run under xvfb-run). Modal screens are
    /// driven and closed from a timer while their own dialog loop runs.
    /// </summary>
    [Collection("Screens")]
    public class ScreenTests
    {
        /// <summary>A thrown exception ("boum"), with its stack trace, for the error screens.</summary>
        internal static Exception f_Exception()
        {
            // Throwing and catching fills in StackTrace; an exception that was only constructed
            // would have none.
            try { throw new InvalidOperationException("boum"); }
            catch (Exception ex) { return ex; }
        }

        /// <summary>
        /// Runs p_Afficher, which shows a modal T; once T is visible, p_Piloter reads and drives it.
        /// The form is closed afterwards if p_Piloter left it open, and after 10 s in any case.
        /// </summary>
        internal static void Piloter<T>(Action p_Afficher, Action<T> p_Piloter) where T : Form
        {
            Exception erreur = null;
            // This is the deadline for the form to appear. A tick after it records a
            // TimeoutException instead of polling forever.
            DateTime limite = DateTime.Now.AddSeconds(10);
            using (var timer = new Timer { Interval = 50 })
            {
                timer.Tick += (s, e) =>
                {
                    // Takes the first visible open form of type T, so a T that exists but is not
                    // yet shown is ignored until a later tick.
                    T frm = Application.OpenForms.OfType<T>().FirstOrDefault(f => f.Visible);
                    if (frm == null)
                    {
                        if (DateTime.Now > limite) { timer.Stop(); erreur = new TimeoutException(typeof(T).Name); }
                        return;
                    }
                    // Stopping before driving matters when p_Piloter opens a nested dialog. That
                    // dialog pumps messages, and a still-running timer would tick again and drive
                    // the same form a second time.
                    timer.Stop();
                    // A failed assertion is caught rather than left to escape from the tick
                    // handler. The form can then still be closed, and the failure is rethrown on
                    // this thread once p_Afficher returns.
                    try { p_Piloter(frm); }
                    catch (Exception ex) { erreur = ex; }
                    // The callback may already have closed or disposed the form through a button.
                    // Close is only needed while it is still showing, and it is what lets
                    // ShowDialog return.
                    if (!frm.IsDisposed && frm.Visible) frm.Close();
                };
                timer.Start();
                // This call blocks in the modal loop, and the ticks above run inside it.
                p_Afficher();
            }
            // Wrapping puts the form type in the message and keeps the original failure as the
            // inner exception.
            if (erreur != null) throw new Exception("while driving " + typeof(T).Name, erreur);
        }

        internal static C Ctl<C>(Control p_Parent, string p_Nom) where C : Control
        {
            // Searches all nested children. Single throws when the name matches no control or more
            // than one, and the cast throws when the control has another type.
            return (C)p_Parent.Controls.Find(p_Nom, true).Single();
        }

        private static void Invoquer(object p_Objet, Type p_Type, string p_Methode, object p_Argument)
        {
            // NonPublic reaches protected raisers such as OnMouseDown and OnButtonClick. If the
            // name is wrong, GetMethod returns null and the call throws NullReferenceException.
            p_Type.GetMethod(p_Methode, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(p_Objet, new[] { p_Argument });
        }

        [Fact]
        public void MsgBox_ShowsTextIconAndButtonsAndReturnsTheButtonPressed()
        {
            eMsgBoxResult resultat = 0;
            // Button3 and Button4 are given empty labels, and the test expects Button3 to be
            // hidden.
            Piloter<frmMsgBox>(() => resultat = frmMsgBox.ShowMsg("Fichier absent", "Oui", "Non", "", "", eMsgBoxIcon.Information, "Titre"), frm =>
            {
                Assert.Equal("Titre", frm.Text);
                Assert.Equal("Fichier absent", Ctl<Label>(frm, "Message").Text);
                Assert.False(Ctl<Button>(frm, "Button3").Visible);
                // Information is the second image of the list: the blue one.
                var image = (Bitmap)Ctl<PictureBox>(frm, "Icon").Image;
                Assert.Equal(Color.FromArgb(40, 90, 200).ToArgb(), image.GetPixel(10, 24).ToArgb());
                Ctl<Button>(frm, "Button2").PerformClick();
            });
            // The result names the pressed button by position, so clicking Button2 ("Non") returns
            // Button2.
            Assert.Equal(eMsgBoxResult.Button2, resultat);

            // Closed without a button (Escape, close box): Button3 is reported.
            Piloter<frmMsgBox>(() => resultat = frmMsgBox.ShowMsg("?", "Oui", "", "Annuler", "", eMsgBoxIcon.Aucune, "Titre"), frm =>
            {
                // With eMsgBoxIcon.Aucune the icon box is hidden.
                Assert.False(Ctl<PictureBox>(frm, "Icon").Visible);
                frm.Close();
            });
            Assert.Equal(eMsgBoxResult.Button3, resultat);
        }

        [Fact]
        public void PrintPreview_ShowsTheDocumentZoomsAndAdjusts()
        {
            var document = new PrintDocument();
            int page = 0;
            // Resetting on BeginPrint makes every render of the preview restart at page 1, so each
            // pass produces exactly three pages.
            document.BeginPrint += (s, e) => page = 0;
            document.PrintPage += (s, e) =>
            {
                e.Graphics.DrawString("Page " + (++page), SystemFonts.DefaultFont, Brushes.Black, 10, 10);
                // Pages 1 and 2 ask for more, and page 3 ends the document.
                e.HasMorePages = page < 3;
            };
            int reconstructions = 0;
            var frm = new frmPrintPreview { AdjustmentVisible = true };
            // The handler sets the count through its ref parameter; 3 matches what PrintPage
            // produces.
            frm.GetPageCount += (ref int n) => n = 3;
            frm.OnReBuild += () => reconstructions++;
            // Mono reads page settings from an installed printer only; with none (as here) the
            // document is refused, and the preview is shown without one.
            if (PrinterSettings.InstalledPrinters.Count > 0)
                frm.Formulaire_Configurer(ref document);
            else
                using (var sansImprimante = new frmPrintPreview())
                    Assert.Throws<InvalidPrinterException>(() => sansImprimante.Formulaire_Configurer(ref document));

            DialogResult resultat = DialogResult.None;
            Piloter<frmPrintPreview>(() => resultat = frm.ShowDialog(), f =>
            {
                var outils = Ctl<ToolBar>(f, "bar_Outils");
                var etat = Ctl<StatusBar>(f, "bar_Status");
                // ToolBar buttons have no PerformClick, so a click is raised by calling the
                // toolbar's protected OnButtonClick with the named button.
                Action<string> cliquer = nom => Invoquer(outils, typeof(ToolBar), "OnButtonClick",
                    new ToolBarButtonClickEventArgs(outils.Buttons.Cast<ToolBarButton>().Single(b => b.Name == nom)));
                Assert.Equal("Echelle : 100 %", etat.Panels[1].Text);
                cliquer("btn_ZoomPlus");
                // One ZoomPlus step takes the scale from 100 % to 125 %.
                Assert.Equal("Echelle : 125 %", etat.Panels[1].Text);
                cliquer("btn_Vue4pages");
                Assert.Equal("Pages 1 à 3 / 3", etat.Panels[0].Text);
                // The multi-page view fits the three pages at 50 %, and the status shows the range
                // 1 to 3 of 3.
                Assert.Equal("Echelle : 50 %", etat.Panels[1].Text);
                // All three pages are in view, so Next is off.
                Assert.False(outils.Buttons.Cast<ToolBarButton>().Single(b => b.Name == "btn_NaviSuiv").Enabled);
                cliquer("btn_AjusterLargeur");
                Assert.Equal(ePrintAdjustment.Width, f.PrintAdjustment);
                // Exactly one rebuild is counted across the zoom, view and width clicks together.
                Assert.Equal(1, reconstructions);
                cliquer("btn_Quitter");
            });
            // Quitter ends the dialog with Abort; PageCount is checked after the dialog has
            // closed.
            Assert.Equal(DialogResult.Abort, resultat);
            Assert.Equal(3, frm.PageCount);
        }

        [Fact]
        public void ErreurSimple_ShowsMessageCodeAndTitleAndHidesWhatIsEmpty()
        {
            int logiciel = 1;
            // logiciel goes by ref as the method requires. The expected label 0102-0101 pairs the
            // values 1 and 2 as 01 and 02, then the digits of E#0101.
            Piloter<frmErreurSimple>(() => frmErreurSimple.afficherErreur(ref logiciel, 2, "E#0101", "Connexion impossible", "Erreur"), frm =>
            {
                Assert.Equal("Erreur", frm.Text);
                Assert.Equal("Connexion impossible", Ctl<Label>(frm, "lbl_Message").Text);
                Assert.Equal("0102-0101", Ctl<Label>(frm, "lbl_Code_Erreur").Text);
                var btn_ok = Ctl<Button>(frm, "btn_ok");
                // Checks that the client area reaches the OK button's bottom edge, so the button
                // is not clipped; on failure the message shows both numbers.
                Assert.True(frm.ClientSize.Height >= btn_ok.Bottom, frm.ClientSize.Height + " < " + btn_ok.Bottom);
                btn_ok.PerformClick();
                // OK closes the form inside the callback, so Piloter finds it no longer visible
                // and does not close it again.
                Assert.False(frm.Visible);
            });

            // Without a code, function or stack trace, the code label and Details button are hidden.
            var exception = new claException("Disque plein");
            Piloter<frmErreurSimple>(() => frmErreurSimple.afficherErreur(ref exception, "Erreur"), frm =>
            {
                Assert.Equal("Disque plein", Ctl<Label>(frm, "lbl_Message").Text);
                Assert.False(Ctl<Label>(frm, "lbl_Code_Erreur").Visible);
                Assert.False(Ctl<Button>(frm, "btn_Details").Visible);
            });

            // Détails shows the function name below the message, and the form grows to hold it.
            exception = new claException("Disque plein", "f_Sauver");
            Piloter<frmErreurSimple>(() => frmErreurSimple.afficherErreur(ref exception, "Erreur"), frm =>
            {
                // After the click, the form must have grown so that the bottom of the details box
                // still fits in the client area.
                Ctl<Button>(frm, "btn_Details").PerformClick();
                var l_Details = Ctl<TextBox>(frm, "lbl_details");
                Assert.Equal("f_Sauver", l_Details.Text);
                Assert.True(frm.ClientSize.Height >= l_Details.Bottom, frm.ClientSize.Height + " < " + l_Details.Bottom);
            });
        }

        [Fact]
        public void HatchPicker_DoubleClickOnACellChoosesItsPattern()
        {
            var frm = new frmHatchPicker();
            // Cross is preselected, so ending with Horizontal shows that the double click made the
            // choice.
            frm.Formulaire_Configurer(HatchStyle.Cross);
            DialogResult resultat = DialogResult.None;
            Piloter<frmHatchPicker>(() => resultat = frm.ShowDialog(), f =>
            {
                // Third grid row, first column (Horizontal): cells are 20 wide with 6 between,
                // under the no-pattern strip, and the grid is centred in the drawing box.
                var dessin = Ctl<PictureBox>(f, "pic_Dessin");
                // 26 is a 20-wide cell plus the 6 gap, 150 and 202 are the centred grid's width
                // and height, and +5 lands inside the cell. For example, for a 250 by 300 box: x =
                // (250 - 150) / 2 + 5 = 55, and y = (300 - 202) / 2 + 78 + 5 = 132.
                int x = (dessin.Width - 150) / 2 + 5;
                int y = (dessin.Height - 202) / 2 + 26 * 3 + 5;
                // Clicks = 2 in the MouseEventArgs makes this mouse-down a double click, which is
                // expected to end the dialog with OK.
                Invoquer(dessin, typeof(Control), "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 2, x, y, 0));
            });
            Assert.Equal(DialogResult.OK, resultat);
            Assert.Equal(HatchStyle.Horizontal, frm.MotifChoisi);
        }

        [Fact]
        public void Progression_IsDrivenFromAnotherThreadAndClosed()
        {
            var frm = new frmProgression();
            frm.Show();
            Action<Action> depuisUnAutreFil = action =>
            {
                // The action runs on a pool thread while this thread keeps pumping messages.
                // Updates the form marshals back to this thread can therefore complete rather than
                // wait on an idle loop.
                Task tache = Task.Run(action);
                while (!tache.IsCompleted) Application.DoEvents();
                // Wait rethrows any exception from the action, wrapped in an AggregateException.
                tache.Wait();
            };
            depuisUnAutreFil(() =>
            {
                frm.Titre = "Calcul";
                frm.Delegate_Attente_Progression1(40, "Etape 1");
            });
            Assert.Equal("Calcul", frm.Titre);
            Assert.Equal("40 %", Ctl<Label>(frm, "txt_PourcentageProgression1").Text);
            Assert.Equal("Etape 1", Ctl<Label>(frm, "lbl_TexteEtat1").Text);
            // A value of 150 is expected to show as 100 %, so progress beyond the range is capped.
            depuisUnAutreFil(() => frm.ModifierProgression1(150, ""));
            Assert.Equal("100 %", Ctl<Label>(frm, "txt_PourcentageProgression1").Text);
            depuisUnAutreFil(() => frm.Delegate_Attente_Fermer());
            // Either outcome counts as closed, since closing may dispose the form or only hide it.
            Assert.True(frm.IsDisposed || !frm.Visible);
        }

        [Fact]
        public void GradientPanel_PaintsFromStartToEndColour()
        {
            var panneau = new ctlGradientPanel { Size = new Size(100, 20), ShowGradientColor = true,
                GradientColorStart = Color.Red, GradientColorEnd = Color.Blue, GradientAlpha = 0f };
            using (var frm = new Form())
            using (var image = new Bitmap(100, 20))
            {
                frm.Controls.Add(panneau);
                // The form is shown first, so the panel lives in a displayed form before
                // DrawToBitmap renders it.
                frm.Show();
                panneau.DrawToBitmap(image, new Rectangle(0, 0, 100, 20));
                Color gauche = image.GetPixel(2, 10), droite = image.GetPixel(97, 10);
                // Sampling 2 px in from each edge, with loose thresholds, tolerates blending near
                // the ends.
                Assert.True(gauche.R > 200 && gauche.B < 50, gauche.ToString());
                Assert.True(droite.B > 200 && droite.R < 50, droite.ToString());
            }
        }
    }
}
