/*
 * Runs the dialog for entering, viewing, editing or deleting an activation key for a licence whose
 * key may come in one or two parts. The owner builds it with the licence manager, the licence and
 * an existing key (or null to enter a new one), then calls Formulaire_Configurer, which picks
 * creation or edit mode and fills the boxes; Load only localizes the fixed labels. In creation
 * mode each part is typed or pasted into one 1-character box and nine 4-character boxes, checked
 * through the manager's Declarer_CA as focus leaves the boxes, and saved by CA_Creer when
 * Enregistrer is pressed. In edit mode the key boxes stay read-only, and only the description can
 * be saved or the key deleted. _oCA1 and _oCA2 hold the current part objects and are replaced on
 * each re-declaration, while _Flag_Chargement_CA_en_cours stops the auto-advance handlers while
 * boxes are filled by code.
 */
using System;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace CalreVo.Kernel
{
    public partial class frmCleActivation : System.Windows.Forms.Form
    {
        /// <summary>
        /// Stores the collaborators only; no control is filled until Formulaire_Configurer runs.
        /// When the licence has two parts and an existing first part is given, the matching second
        /// part is looked up with Chercher_CA using the first part's temporary flag, so a temporary
        /// part 1 is paired with a temporary part 2.
        /// </summary>
        public frmCleActivation(ref ClaLicenceManagerRoot p_LicenceManager, ClaLicence p_Licence, ClaCleActivation p_CA1, string p_Texte_Application, bool p_Modification_Autorisee)
        {
            InitializeComponent();
            _oLicenceManager = p_LicenceManager;
            _oLicence = p_Licence;
            _oCA1 = p_CA1;

            if ((_oLicence != null) && _oLicence.LIC_NbParties == 2 && _oCA1 != null)
            {
                _oCA2 = _oLicence.Chercher_CA(2, _oCA1.Temporaire);
            }

            _Texte_Application = p_Texte_Application;
            _Modification_Autorisee = p_Modification_Autorisee;
        }

        /// <summary>
        /// Joined text of the ten part-1 boxes as last sent to Declarer_CA; txt_ca1_x_Leave
        /// compares against it so that part 1 is re-declared only when the typed key has changed.
        /// </summary>
        private string _CA1_Saisie = "";
        /// <summary>
        /// Same role for part 2, compared in txt_ca2_x_Leave.
        /// </summary>
        private string _CA2_Saisie = "";
        private ClaLicenceManagerRoot _oLicenceManager;
        private ClaLicence _oLicence;
        private dsLicences _dsProduits;
        /// <summary>
        /// Current part-1 key object: the one passed in for edit mode, otherwise replaced by each
        /// Declarer_CA call in creation mode and null until the first one.
        /// </summary>
        private ClaCleActivation _oCA1;
        private ClaCleActivation _oCA2;
        /// <summary>
        /// True when no key was passed in; CA1_Valider and CA2_Valider return at once when it is
        /// false, and btn_OK_Click chooses between CA_Creer and CA_Modifier on it.
        /// </summary>
        private bool _Mode_Creation;
        /// <summary>
        /// Governs whether the description, Enregistrer and Supprimer are enabled in edit mode; it
        /// is cleared after a failed write so the actions stay off.
        /// </summary>
        private bool _Modification_Autorisee;
        /// <summary>
        /// Localization source for every GetText call in the form.
        /// </summary>
        private ClaLocalisation _oLocal = new ClaLocalisation("calrevo.kernel.renbetec");
        private string _Texte_Application = "";
        /// <summary>
        /// Set by the first CA1_Valider (leaving the last part-1 box or pasting); only after that
        /// does leaving any other part-1 box re-check the key.
        /// </summary>
        private bool _Premier_Controle_Effectue_1;
        /// <summary>
        /// Part-2 counterpart, set by the first CA2_Valider.
        /// </summary>
        private bool _Premier_Controle_Effectue_2;
        /// <summary>
        /// While true, the TextChanged handlers do not move the focus, so filling the boxes by code
        /// on load or paste does not jump from box to box.
        /// </summary>
        private bool _Flag_Chargement_CA_en_cours;

        /// <summary>
        /// KeyPreview is on, so Escape reaches this handler whatever control has focus; setting
        /// DialogResult closes a dialog shown with ShowDialog, with the same result as Fermer.
        /// </summary>
        private void frmMain_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            if (e.KeyCode == System.Windows.Forms.Keys.Escape)
            {
                this.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            }
        }

        /// <summary>
        /// Only the fixed texts are localized here; the mode-dependent setup is done in
        /// Formulaire_Configurer.
        /// </summary>
        private void frmLicenceClient_Load(object sender, System.EventArgs e)
        {
            Formulaire_Localiser();
        }

        /// <summary>
        /// Both part headings use the same text entry, with 1 or 2 passed for its %1 placeholder.
        /// </summary>
        private void Formulaire_Localiser()
        {
            lbl_CP.Text = _oLocal.GetText(0, "_#0089", "Cl\u00e9 Poste") + " :";
            lbl_Partie_1.Text = _oLocal.GetText(0, "_#0090", "Partie %1", Convert.ToString(1)) + " :";
            lbl_Partie_2.Text = _oLocal.GetText(0, "_#0090", "Partie %1", Convert.ToString(2)) + " :";
            lbl_Desc.Text = _oLocal.GetText(0, "_#0091", "Description") + " :";
            lbl_Message.Text = _oLocal.GetText(0, "_#0093", "Statut de la cl\u00e9") + " :";
            btn_Supprimer.Text = _oLocal.GetText(0, "_#0094", "Supprimer");
            btn_OK.Text = _oLocal.GetText(0, "_#0107", "Enregistrer");
            btn_Fermer.Text = _oLocal.GetText(0, "_#0005", "Fermer");
        }

        /// <summary>
        /// Must be called after construction to put the dialog in a usable state. It resets the
        /// first-check flags, words the key label by the manager's key type, shows the workstation
        /// key, then chooses the mode from whether a key object was passed in.
        /// </summary>
        public void Formulaire_Configurer()
        {
            if (_oLicenceManager.Icon is object)
            {
                this.Icon = _oLicenceManager.Icon;
            }

            _Premier_Controle_Effectue_1 = false;
            _Premier_Controle_Effectue_2 = false;

            // Only the ServeurVLS key type gets the server wording; every other type gets the
            // plain label.
            if (_oLicenceManager.Type_Cle == ClaCleActivation.eTypeCleActivation.ServeurVLS)
            {
                lbl_CA.Text = _oLocal.GetText(0, "_#0069", "Cl\u00e9 d\u0027Activation d\u0027une licence SERVEUR") + " :";
            }
            else
            {
                lbl_CA.Text = _oLocal.GetText(0, "_#0070", "Cl\u00e9 d\u0027Activation") + " :";
            }

            lbl_App.Text = _Texte_Application;
            txt_Desc.Text = "";
            lbl_Retour.Text = "";
            CP_Charger();

            // Edit mode: the stored key is shown read-only, part 2 is shown only when the licence
            // has two parts, and the write actions follow _Modification_Autorisee. Focus goes to
            // Fermer because the other controls may all be disabled.
            if (_oCA1 is object)
            {
                _Mode_Creation = false;
                this.Text = _oLocal.GetText(0, "_#0070", "Cl\u00e9 d\u0027Activation");
                CA_Charger();
                CA1_Activer(false);
                CA2_Activer(false, _oLicence.LIC_NbParties == 2);
                txt_Desc.Enabled = _Modification_Autorisee;
                btn_OK.Enabled = _Modification_Autorisee;
                btn_Supprimer.Visible = true;
                btn_Supprimer.Enabled = _Modification_Autorisee;
                btn_Fermer.Focus();
            }
            else
            {
                // Creation mode: all boxes are cleared, only part 1 is editable, and part 2 stays
                // hidden until part 1 validates on a two-part licence. Enregistrer stays disabled
                // until a valid key has been declared.
                _Mode_Creation = true;
                this.Text = _oLocal.GetText(0, "_#0108", "Saisie d\u0027une nouvelle Cl\u00e9 d\u0027Activation");
                CA1_Initialiser();
                CA2_Initialiser();
                CA1_Activer(true);
                CA2_Activer(false, false);
                // The description is prefilled with today's date in the current culture's short
                // format.
                txt_Desc.Text = _oLocal.GetText(0, "_#0109", "Licence enregistrée le %1", DateTime.Today.ToShortDateString());
                txt_Desc.Enabled = true;
                btn_OK.Enabled = false;
                btn_Supprimer.Visible = false;
            }
        }

        /// <summary>
        /// The workstation key is expected as five dash-separated groups, and a UBound of 4 means
        /// exactly five entries. Any other count, such as a key with four or six groups, leaves all
        /// five labels empty instead of showing a partial key.
        /// </summary>
        private void CP_Charger()
        {
            string[] P;
            P = _oLicenceManager.ClePoste.CP.Split('-');

            if (Information.UBound(P, 1) == 4)
            {
                lbl_cp0.Text = P[0];
                lbl_cp1.Text = P[1];
                lbl_cp2.Text = P[2];
                lbl_cp3.Text = P[3];
                lbl_cp4.Text = P[4];
            }
            else
            {
                lbl_cp0.Text = "";
                lbl_cp1.Text = "";
                lbl_cp2.Text = "";
                lbl_cp3.Text = "";
                lbl_cp4.Text = "";
            }
        }

        /// <summary>
        /// Clearing by code still raises TextChanged, but an empty box fails the length tests
        /// there, so no focus moves.
        /// </summary>
        private void CA1_Initialiser()
        {
            txt_ca1_L.Text = "";
            txt_ca1_0.Text = "";
            txt_ca1_1.Text = "";
            txt_ca1_2.Text = "";
            txt_ca1_3.Text = "";
            txt_ca1_4.Text = "";
            txt_ca1_5.Text = "";
            txt_ca1_6.Text = "";
            txt_ca1_7.Text = "";
            txt_ca1_8.Text = "";
        }

        private void CA2_Initialiser()
        {
            txt_ca2_L.Text = "";
            txt_ca2_0.Text = "";
            txt_ca2_1.Text = "";
            txt_ca2_2.Text = "";
            txt_ca2_3.Text = "";
            txt_ca2_4.Text = "";
            txt_ca2_5.Text = "";
            txt_ca2_6.Text = "";
            txt_ca2_7.Text = "";
            txt_ca2_8.Text = "";
        }

        /// <summary>
        /// Fills the boxes from the stored key strings split on '-': the single leading character,
        /// then nine groups of four. A key with fewer than ten groups leaves that part's boxes
        /// unchanged. The loading flag is raised around the filling so that a box reaching its full
        /// length does not move the focus.
        /// </summary>
        private void CA_Charger()
        {
            string[] P;
            _Flag_Chargement_CA_en_cours = true;
            P = _oCA1.CA.Split('-');

            if (Information.UBound(P, 1) >= 9)
            {
                txt_ca1_L.Text = P[0];
                txt_ca1_0.Text = P[1];
                txt_ca1_1.Text = P[2];
                txt_ca1_2.Text = P[3];
                txt_ca1_3.Text = P[4];
                txt_ca1_4.Text = P[5];
                txt_ca1_5.Text = P[6];
                txt_ca1_6.Text = P[7];
                txt_ca1_7.Text = P[8];
                txt_ca1_8.Text = P[9];
            }

            // Relies on _oCA2 from the constructor's Chercher_CA lookup, which runs under the same
            // two-part condition.
            if (_oLicence.LIC_NbParties == 2)
            {
                P = _oCA2.CA.Split('-');

                if (Information.UBound(P, 1) >= 9)
                {
                    txt_ca2_L.Text = P[0];
                    txt_ca2_0.Text = P[1];
                    txt_ca2_1.Text = P[2];
                    txt_ca2_2.Text = P[3];
                    txt_ca2_3.Text = P[4];
                    txt_ca2_4.Text = P[5];
                    txt_ca2_5.Text = P[6];
                    txt_ca2_6.Text = P[7];
                    txt_ca2_7.Text = P[8];
                    txt_ca2_8.Text = P[9];
                }
            }
            else
            {
                CA2_Initialiser();
            }

            _Flag_Chargement_CA_en_cours = false;

            txt_Desc.Text = _oCA1.Description;
            lbl_Retour.Text = "";

            // Information sur l'environnement et la validité de la CA.
            if (_oCA1.Chargee)
            {
                // The environment is reported only when LIC_CRCE differs from "0000". Entries end
                // with "; " or a line break, so the status reads as one running text.
                if (_oCA1.LIC_CRCE != "0000")
                {
                    lbl_Retour.Text += _oLocal.GetText(0, "_#0110", "Environnement %1", _oCA1.LIC_CRCE) + "; ";
                }

                if (_oCA1.Temporaire)
                {
                    lbl_Retour.Text += _oLocal.GetText(0, "_#0111", "Clé d'activation temporaire jusqu'au %1.", _oCA1.DL_Date.ToShortDateString()) + "\r\n";
                }
                else
                {
                    lbl_Retour.Text += _oLocal.GetText(0, "_#0113", "Cl\u00e9 d\u0027activation permanente.") + "\r\n";
                }
            }

            // Message d'erreur renvoyé par la CA.
            if (_oCA1.Message_Erreur.Length > 0)
            {
                // Part 1's error takes precedence; part 2's error is shown only when part 1 has
                // none, and it is tagged with the part-2 heading so the user can tell which part
                // failed.
                lbl_Retour.Text += _oCA1.Message_Erreur;
            }
            else if (_oCA2 != null && _oCA2.Message_Erreur.Length > 0)
            {
                lbl_Retour.Text += _oCA2.Message_Erreur + " (" + _oLocal.GetText(0, "_#0090", "Partie %1", Convert.ToString(2)) + ")";
            }
        }

        /// <summary>
        /// Runs when focus leaves the last part-1 box or after a paste, and only in creation mode.
        /// It joins the ten boxes without dashes (one character plus nine groups of four gives 37
        /// characters), declares them as part 1 and records that a first check happened. A valid
        /// key on a one-part licence enables Enregistrer, and a valid first part of a two-part key
        /// unlocks part 2. Otherwise the error is shown, Enregistrer is disabled and focus returns
        /// to the first box.
        /// </summary>
        private void CA1_Valider()
        {
            if (!_Mode_Creation)
                return;
            _CA1_Saisie = txt_ca1_L.Text + txt_ca1_0.Text + txt_ca1_1.Text + txt_ca1_2.Text + txt_ca1_3.Text + txt_ca1_4.Text + txt_ca1_5.Text + txt_ca1_6.Text + txt_ca1_7.Text + txt_ca1_8.Text;
            _oCA1 = _oLicenceManager.Declarer_CA(_CA1_Saisie, 1);
            _Premier_Controle_Effectue_1 = true;

            if (_oCA1.Valide)
            {
                lbl_Retour.Text = "";

                if (_oLicenceManager.LIC_NbParties == 1)
                {
                    btn_OK.Enabled = true;
                    txt_Desc.Focus();
                }
                else
                {
                    CA2_Activer(true, true);
                    txt_ca2_L.Focus();
                }
            }
            else
            {
                lbl_Retour.Text = _oCA1.Message_Erreur;
                btn_OK.Enabled = false;
                txt_ca1_L.Focus();
            }
        }

        /// <summary>
        /// Same flow for part 2. A valid part enables Enregistrer without being compared with part
        /// 1; that comparison happens in CA_Creer at save time.
        /// </summary>
        private void CA2_Valider()
        {
            if (!_Mode_Creation)
                return;
            _CA2_Saisie = txt_ca2_L.Text + txt_ca2_0.Text + txt_ca2_1.Text + txt_ca2_2.Text + txt_ca2_3.Text + txt_ca2_4.Text + txt_ca2_5.Text + txt_ca2_6.Text + txt_ca2_7.Text + txt_ca2_8.Text;
            _oCA2 = _oLicenceManager.Declarer_CA(_CA2_Saisie, 2);
            _Premier_Controle_Effectue_2 = true;

            if (_oCA2.Valide)
            {
                lbl_Retour.Text = "";
                btn_OK.Enabled = true;
                txt_Desc.Focus();
            }
            else
            {
                lbl_Retour.Text = _oCA2.Message_Erreur + " (" + _oLocal.GetText(0, "_#0090", "Partie %1", Convert.ToString(2)) + ")";
                btn_OK.Enabled = false;
                txt_ca2_L.Focus();
            }
        }

        /// <summary>
        /// Re-reads and re-declares both parts from the boxes instead of relying on earlier checks,
        /// because a box may have changed since then. Part 2 is declared only when part 1 is valid
        /// and the licence has two parts, and the pair must then pass CA_Controler_Compatibilite.
        /// On any failure it returns false, with the reason left in lbl_Retour.
        /// </summary>
        private bool CA_Creer()
        {
            bool CA_OK = false;

            _CA1_Saisie = txt_ca1_L.Text + txt_ca1_0.Text + txt_ca1_1.Text + txt_ca1_2.Text + txt_ca1_3.Text + txt_ca1_4.Text + txt_ca1_5.Text + txt_ca1_6.Text + txt_ca1_7.Text + txt_ca1_8.Text;
            _CA2_Saisie = txt_ca2_L.Text + txt_ca2_0.Text + txt_ca2_1.Text + txt_ca2_2.Text + txt_ca2_3.Text + txt_ca2_4.Text + txt_ca2_5.Text + txt_ca2_6.Text + txt_ca2_7.Text + txt_ca2_8.Text;
            _oCA1 = _oLicenceManager.Declarer_CA(_CA1_Saisie, 1);

            if (_oCA1.Valide)
            {
                if (_oLicenceManager.LIC_NbParties == 1)
                {
                    CA_OK = true;
                }
                else
                {
                    _oCA2 = _oLicenceManager.Declarer_CA(_CA2_Saisie, 2);

                    if (_oCA2.Valide)
                    {
                        // La deuxième partie de la clé est valide, elle doit correspondre à la première.
                        CA_OK = CA_Controler_Compatibilite();
                    }
                    else
                    {
                        lbl_Retour.Text = _oLocal.GetText(0, "_#0062", "L\u0027enregistrement de la partie %1 a échoué.", Convert.ToString(2)) + "\r\n" + _oCA2.Message_Erreur;
                    }
                }
            }
            else
            {
                lbl_Retour.Text = _oLocal.GetText(0, "_#0062", "L\u0027enregistrement de la partie %1 a échoué.", Convert.ToString(1)) + "\r\n" + _oCA1.Message_Erreur;
            }

            if (!CA_OK)
            {
                return false;
            }

            // Only part 1 carries the description.
            _oCA1.Description = txt_Desc.Text;

            ClaLicence LicenceSDU;

            try
            {
                // Each part is added in turn, and LicenceSDU keeps the licence returned by the
                // last call; for a two-part key that is the one returned for part 2.
                LicenceSDU = _oLicenceManager.Ajouter_CA(_oCA1);

                if (_oLicenceManager.LIC_NbParties == 2)
                {
                    LicenceSDU = _oLicenceManager.Ajouter_CA(_oCA2);
                }
            }
            catch (Exception e)
            {
                // A failed add is reported both in the status label and in a message box,
                // Enregistrer is disabled and the manager's write-rights check runs; the result is
                // false, so the dialog stays open.
                lbl_Retour.Text = _oLocal.GetText(0, "_#0269", "L\u0027enregistrement du fichier contenant votre licence a échoué : ") + "\r\n" + e.Message + "\r\n" + _oLocal.GetText(0, "_#0155", "il est nécessaire que vous utilisiez un compte Administrateur de votre ordinateur.");
                Interaction.MsgBox(lbl_Retour.Text, MsgBoxStyle.Critical, this.Text);
                btn_OK.Enabled = false;
                _oLicenceManager.Verifier_Droits_Ecriture_Fichier_CA();
                return false;
            }

            // Only after a permanent key is added is the user offered to remove the licence's
            // temporary keys. Once a temporary key has been found, the licence file is written
            // whether or not the user agrees.
            if (!_oCA1.Temporaire)
            {
                if (LicenceSDU.Existe_CA_Temporaire())
                {
                    if (Interaction.MsgBox(_oLocal.GetText(0, "_#0001", "Votre licence contenait déjà une clé temporaire.") + "\r\n\r\n" + _oLocal.GetText(0, "_#0014", "Voulez-vous la supprimer ?"), MsgBoxStyle.Question | MsgBoxStyle.YesNo, this.Text) == MsgBoxResult.Yes)
                    {
                        LicenceSDU.Supprimer_CAs_Temporaires();
                    }

                    _oLicenceManager.Ecrire_Fichier_Licence();
                }
            }

            return true;
        }

        /// <summary>
        /// Checks run in a fixed order: LIC_IL, LIC_VL, LIC_CRCE (null taken as empty), then the
        /// temporary flag. The first mismatch sets its message and returns false. For example, two
        /// parts with equal LIC_IL but different LIC_VL get the version message even if their
        /// temporary flags also differ.
        /// </summary>
        private bool CA_Controler_Compatibilite()
        {
            // Les deux parties de la clé doivent concerner la même licence, produit, version etc.
            if (_oCA1.LIC_IL != _oCA2.LIC_IL)
            {
                lbl_Retour.Text = _oLocal.GetText(0, "_#0115", "Les cl\u00e9s concernent des produits diff\u00e9rents");
                return false;
            }

            if (_oCA1.LIC_VL != _oCA2.LIC_VL)
            {
                lbl_Retour.Text = _oLocal.GetText(0, "_#0118", "Les cl\u00e9s concernent des versions diff\u00e9rentes du produit");
                return false;
            }

            if ((_oCA1.LIC_CRCE ?? "") != (_oCA2.LIC_CRCE ?? ""))
            {
                lbl_Retour.Text = _oLocal.GetText(0, "_#0129", "Les cl\u00e9s sont d\u00e9finies pour des environnements diff\u00e9rents");
                return false;
            }

            if (_oCA1.Temporaire != _oCA2.Temporaire)
            {
                lbl_Retour.Text = _oLocal.GetText(0, "_#0137", "Une cl\u00e9 est temporaire, l\u0027autre est d\u00e9finitive");
                return false;
            }

            return true;
        }

        /// <summary>
        /// Saves only a changed description, treating null on either side as empty, so null against
        /// "" writes nothing. DescriptionModifiee is set on the manager before the file is written.
        /// </summary>
        private void CA_Modifier()
        {
            if ((_oCA1.Description ?? "") != (txt_Desc.Text ?? ""))
            {
                _oCA1.Description = txt_Desc.Text;
                _oLicenceManager.DescriptionModifiee = true;

                try
                {
                    _oLicenceManager.Ecrire_Fichier_Licence();
                }
                catch (Exception e)
                {
                    // After a failed write the dialog becomes read-only: Enregistrer and Supprimer
                    // are disabled, _Modification_Autorisee is cleared, and then the manager's
                    // rights check runs.
                    Interaction.MsgBox(_oLocal.GetText(0, "_#0269", "L\u0027enregistrement du fichier contenant votre licence a échoué : ") + "\r\n" + e.Message + "\r\n" + _oLocal.GetText(0, "_#0155", "il est nécessaire que vous utilisiez un compte Administrateur de votre ordinateur."), MsgBoxStyle.Critical, this.Text);
                    btn_OK.Enabled = false;
                    btn_Supprimer.Enabled = false;
                    _Modification_Autorisee = false;
                    _oLicenceManager.Verifier_Droits_Ecriture_Fichier_CA();
                }
            }
        }

        /// <summary>
        /// Asks for confirmation, showing the key's status text, then removes part 1 (and part 2 on
        /// a two-part licence) from the licence passed to the constructor. Returns true only when
        /// the user confirms and the removal succeeds; cancel and failure both return false, so the
        /// dialog stays open.
        /// </summary>
        private bool CA_Supprimer()
        {
            string Titre;
            Titre = _oLocal.GetText(0, "_#0138", "Suppression d\u0027une cl\u00e9 d\u0027activation");

            if (Interaction.MsgBox(_oLocal.GetText(0, "_#0140", "Cette clé va être supprimée (validité : %1)%/Confirmez-vous ?", _oCA1.Texte_Statut), MsgBoxStyle.OkCancel | MsgBoxStyle.Critical | MsgBoxStyle.Question, Titre) == MsgBoxResult.Ok)
            {
                try
                {
                    _oLicence.Supprimer_CA(_oCA1);

                    if (_oLicenceManager.LIC_NbParties == 2)
                    {
                        _oLicence.Supprimer_CA(_oCA2);
                    }
                }
                catch (Exception e)
                {
                    Interaction.MsgBox(_oLocal.GetText(0, "_#0269", "L\u0027enregistrement du fichier contenant votre licence a échoué : ") + "\r\n" + e.Message + "\r\n" + _oLocal.GetText(0, "_#0155", "il est nécessaire que vous utilisiez un compte Administrateur de votre ordinateur."), MsgBoxStyle.Critical, this.Text);
                    btn_OK.Enabled = false;
                    btn_Supprimer.Enabled = false;
                    _Modification_Autorisee = false;
                    _oLicenceManager.Verifier_Droits_Ecriture_Fichier_CA();
                    return false;
                }

                return true;
            }

            return false;
        }

        /// <summary>
        /// Enables or disables all ten part-1 boxes together, and shows the paste button only while
        /// they are editable.
        /// </summary>
        private void CA1_Activer(bool p_Activer)
        {
            txt_ca1_L.Enabled = p_Activer;
            txt_ca1_0.Enabled = p_Activer;
            txt_ca1_1.Enabled = p_Activer;
            txt_ca1_2.Enabled = p_Activer;
            txt_ca1_3.Enabled = p_Activer;
            txt_ca1_4.Enabled = p_Activer;
            txt_ca1_5.Enabled = p_Activer;
            txt_ca1_6.Enabled = p_Activer;
            txt_ca1_7.Enabled = p_Activer;
            txt_ca1_8.Enabled = p_Activer;
            btn_CollerCA1.Visible = p_Activer;
        }

        /// <summary>
        /// p_Saisie decides whether part 2 and both part headings are shown at all, and p_Activer
        /// whether the part-2 boxes accept input and its paste button appears. Edit mode passes
        /// (false, true) on a two-part licence to show part 2 read-only.
        /// </summary>
        private void CA2_Activer(bool p_Activer, bool p_Saisie)
        {
            lbl_Partie_1.Visible = p_Saisie;
            lbl_Partie_2.Visible = p_Saisie;
            txt_ca2_L.Visible = p_Saisie;
            txt_ca2_0.Visible = p_Saisie;
            txt_ca2_1.Visible = p_Saisie;
            txt_ca2_2.Visible = p_Saisie;
            txt_ca2_3.Visible = p_Saisie;
            txt_ca2_4.Visible = p_Saisie;
            txt_ca2_5.Visible = p_Saisie;
            txt_ca2_6.Visible = p_Saisie;
            txt_ca2_7.Visible = p_Saisie;
            txt_ca2_8.Visible = p_Saisie;
            txt_ca2_L.Enabled = p_Activer;
            txt_ca2_0.Enabled = p_Activer;
            txt_ca2_1.Enabled = p_Activer;
            txt_ca2_2.Enabled = p_Activer;
            txt_ca2_3.Enabled = p_Activer;
            txt_ca2_4.Enabled = p_Activer;
            txt_ca2_5.Enabled = p_Activer;
            txt_ca2_6.Enabled = p_Activer;
            txt_ca2_7.Enabled = p_Activer;
            txt_ca2_8.Enabled = p_Activer;
            btn_CollerCA2.Visible = p_Activer;
        }

        /// <summary>
        /// Expects at least ten entries in p_tab_CA, which Formulaire_Coller_CA checks before
        /// calling. Fills all the boxes under the loading flag, then validates at once so a paste
        /// needs no focus change; the flag is cleared only after validation.
        /// </summary>
        private void CA1_Coller(string[] p_tab_CA)
        {
            _Flag_Chargement_CA_en_cours = true;
            CA1_Initialiser();
            txt_ca1_L.Text = p_tab_CA[0];
            txt_ca1_0.Text = p_tab_CA[1];
            txt_ca1_1.Text = p_tab_CA[2];
            txt_ca1_2.Text = p_tab_CA[3];
            txt_ca1_3.Text = p_tab_CA[4];
            txt_ca1_4.Text = p_tab_CA[5];
            txt_ca1_5.Text = p_tab_CA[6];
            txt_ca1_6.Text = p_tab_CA[7];
            txt_ca1_7.Text = p_tab_CA[8];
            txt_ca1_8.Text = p_tab_CA[9];
            CA1_Valider();
            _Flag_Chargement_CA_en_cours = false;
        }

        /// <summary>
        /// Part-2 counterpart of CA1_Coller, ending with CA2_Valider.
        /// </summary>
        private void CA2_Coller(string[] p_tab_CA)
        {
            _Flag_Chargement_CA_en_cours = true;
            CA2_Initialiser();
            txt_ca2_L.Text = p_tab_CA[0];
            txt_ca2_0.Text = p_tab_CA[1];
            txt_ca2_1.Text = p_tab_CA[2];
            txt_ca2_2.Text = p_tab_CA[3];
            txt_ca2_3.Text = p_tab_CA[4];
            txt_ca2_4.Text = p_tab_CA[5];
            txt_ca2_5.Text = p_tab_CA[6];
            txt_ca2_6.Text = p_tab_CA[7];
            txt_ca2_7.Text = p_tab_CA[8];
            txt_ca2_8.Text = p_tab_CA[9];
            CA2_Valider();
            _Flag_Chargement_CA_en_cours = false;
        }

        /// <summary>
        /// Reads text from the clipboard, cleans it with CleanUp_Base32String and cuts it into
        /// parts of 37 characters, one leading character plus nine groups of four. At 74 characters
        /// or more, the first 37 go to part 1 and the rest to part 2; for example, 80 characters
        /// give 37 and 43. Text shorter than 37 characters, or text that Grouper_CA does not turn
        /// into ten groups, is reported as incomplete.
        /// </summary>
        private void Formulaire_Coller_CA(int p_partie)
        {
            IDataObject iData = Clipboard.GetDataObject();
            string storedCA;
            string strCA1 = string.Empty;
            string strCA2 = string.Empty;
            string[] tabCA;
            bool flag_CA_valides = false;

            // Get text data
            if (iData.GetDataPresent(DataFormats.Text))
            {
                storedCA = Conversions.ToString(iData.GetData(DataFormats.Text));
            }
            else
            {
                Interaction.MsgBox(_oLocal.GetText(0, "_#0065", "Le presse-papiers ne contient aucun texte."), MsgBoxStyle.Exclamation, "");
                return;
            }

            strCA1 = NumerationTools.CleanUp_Base32String(storedCA);

            if (strCA1.Length >= 74)
            {
                strCA2 = strCA1.Substring(37);
                strCA1 = strCA1.Substring(0, 37);
            }

            if (strCA1.Length >= 37)
            {
                tabCA = ClaCleActivation.Grouper_CA(strCA1).Split('-');

                if (Information.UBound(tabCA, 1) >= 9)
                {
                    // From part 1, the second half is pasted into part 2 only when the licence has
                    // two parts and the freshly declared part 1 is valid.
                    if (p_partie == 1)
                    {
                        CA1_Coller(tabCA);

                        if (_oLicenceManager.LIC_NbParties == 2 && _oCA1.Valide && strCA2.Length >= 37)
                        {
                            tabCA = ClaCleActivation.Grouper_CA(strCA2).Split('-');

                            if (Information.UBound(tabCA, 1) >= 9)
                            {
                                CA2_Coller(tabCA);
                            }
                        }
                    }
                    else
                    {
                        CA2_Coller(tabCA);
                    }

                    // The flag means the text had the expected shape, not that the key is valid;
                    // validity is reported by the Coller calls.
                    flag_CA_valides = true;
                    btn_OK.Focus();
                }
            }

            if (!flag_CA_valides)
            {
                Interaction.MsgBox(_oLocal.GetText(0, "_#0067", "La cl\u00e9 d\u0027activation dans le presse-papiers est incompl\u00e8te."), MsgBoxStyle.Exclamation, "");
            }
        }

        /// <summary>
        /// Auto-advance: once the single-character box is filled by typing, focus moves to the
        /// first group. Nothing happens while the loading flag is raised.
        /// </summary>
        private void txt_ca1_L_TextChanged(object sender, EventArgs e)
        {
            if (!_Flag_Chargement_CA_en_cours)
            {
                if (txt_ca1_L.TextLength == 1)
                {
                    txt_ca1_0.Focus();
                }
            }
        }

        /// <summary>
        /// Each group box moves focus on its fourth character, and the chain ends at txt_ca1_8,
        /// which hands focus to the description.
        /// </summary>
        private void txt_ca1_0_TextChanged(object sender, EventArgs e)
        {
            if (!_Flag_Chargement_CA_en_cours)
            {
                if (txt_ca1_0.TextLength == 4)
                {
                    txt_ca1_1.Focus();
                }
            }
        }

        private void txt_ca1_1_TextChanged(object sender, EventArgs e)
        {
            if (!_Flag_Chargement_CA_en_cours)
            {
                if (txt_ca1_1.TextLength == 4)
                {
                    txt_ca1_2.Focus();
                }
            }
        }

        private void txt_ca1_2_TextChanged(object sender, EventArgs e)
        {
            if (!_Flag_Chargement_CA_en_cours)
            {
                if (txt_ca1_2.TextLength == 4)
                {
                    txt_ca1_3.Focus();
                }
            }
        }

        private void txt_ca1_3_TextChanged(object sender, EventArgs e)
        {
            if (!_Flag_Chargement_CA_en_cours)
            {
                if (txt_ca1_3.TextLength == 4)
                {
                    txt_ca1_4.Focus();
                }
            }
        }

        private void txt_ca1_4_TextChanged(object sender, EventArgs e)
        {
            if (!_Flag_Chargement_CA_en_cours)
            {
                if (txt_ca1_4.TextLength == 4)
                {
                    txt_ca1_5.Focus();
                }
            }
        }

        private void txt_ca1_5_TextChanged(object sender, EventArgs e)
        {
            if (!_Flag_Chargement_CA_en_cours)
            {
                if (txt_ca1_5.TextLength == 4)
                {
                    txt_ca1_6.Focus();
                }
            }
        }

        private void txt_ca1_6_TextChanged(object sender, EventArgs e)
        {
            if (!_Flag_Chargement_CA_en_cours)
            {
                if (txt_ca1_6.TextLength == 4)
                {
                    txt_ca1_7.Focus();
                }
            }
        }

        private void txt_ca1_7_TextChanged(object sender, EventArgs e)
        {
            if (!_Flag_Chargement_CA_en_cours)
            {
                if (txt_ca1_7.TextLength == 4)
                {
                    txt_ca1_8.Focus();
                }
            }
        }

        /// <summary>
        /// Moving focus from here raises Leave on txt_ca1_8, which runs CA1_Valider.
        /// </summary>
        private void txt_ca1_8_TextChanged(object sender, EventArgs e)
        {
            if (!_Flag_Chargement_CA_en_cours)
            {
                if (txt_ca1_8.TextLength == 4)
                {
                    txt_Desc.Focus();
                }
            }
        }

        /// <summary>
        /// The part-2 chain follows the same rules as part 1.
        /// </summary>
        private void txt_ca2_L_TextChanged(object sender, EventArgs e)
        {
            if (!_Flag_Chargement_CA_en_cours)
            {
                if (txt_ca2_L.TextLength == 1)
                {
                    txt_ca2_0.Focus();
                }
            }
        }

        private void txt_ca2_0_TextChanged(object sender, EventArgs e)
        {
            if (!_Flag_Chargement_CA_en_cours)
            {
                if (txt_ca2_0.TextLength == 4)
                {
                    txt_ca2_1.Focus();
                }
            }
        }

        private void txt_ca2_1_TextChanged(object sender, EventArgs e)
        {
            if (!_Flag_Chargement_CA_en_cours)
            {
                if (txt_ca2_1.TextLength == 4)
                {
                    txt_ca2_2.Focus();
                }
            }
        }

        private void txt_ca2_2_TextChanged(object sender, EventArgs e)
        {
            if (!_Flag_Chargement_CA_en_cours)
            {
                if (txt_ca2_2.TextLength == 4)
                {
                    txt_ca2_3.Focus();
                }
            }
        }

        private void txt_ca2_3_TextChanged(object sender, EventArgs e)
        {
            if (!_Flag_Chargement_CA_en_cours)
            {
                if (txt_ca2_3.TextLength == 4)
                {
                    txt_ca2_4.Focus();
                }
            }
        }

        private void txt_ca2_4_TextChanged(object sender, EventArgs e)
        {
            if (!_Flag_Chargement_CA_en_cours)
            {
                if (txt_ca2_4.TextLength == 4)
                {
                    txt_ca2_5.Focus();
                }
            }
        }

        private void txt_ca2_5_TextChanged(object sender, EventArgs e)
        {
            if (!_Flag_Chargement_CA_en_cours)
            {
                if (txt_ca2_5.TextLength == 4)
                {
                    txt_ca2_6.Focus();
                }
            }
        }

        private void txt_ca2_6_TextChanged(object sender, EventArgs e)
        {
            if (!_Flag_Chargement_CA_en_cours)
            {
                if (txt_ca2_6.TextLength == 4)
                {
                    txt_ca2_7.Focus();
                }
            }
        }

        private void txt_ca2_7_TextChanged(object sender, EventArgs e)
        {
            if (!_Flag_Chargement_CA_en_cours)
            {
                if (txt_ca2_7.TextLength == 4)
                {
                    txt_ca2_8.Focus();
                }
            }
        }

        /// <summary>
        /// Leaving this box for the description raises txt_ca2_8_Leave and so runs CA2_Valider.
        /// </summary>
        private void txt_ca2_8_TextChanged(object sender, EventArgs e)
        {
            if (!_Flag_Chargement_CA_en_cours)
            {
                if (txt_ca2_8.TextLength == 4)
                {
                    txt_Desc.Focus();
                }
            }
        }

        /// <summary>
        /// Shared Leave handler for part-1 boxes L and 0 to 7 as wired, although the L box has no
        /// Leave handler. It does nothing before the first CA1_Valider, then re-declares part 1
        /// only if the joined text differs from _CA1_Saisie, so tabbing through unchanged boxes
        /// costs nothing. On failure it shows the error and disables Enregistrer, but leaves focus
        /// where the user put it.
        /// </summary>
        private void txt_ca1_x_Leave(object sender, EventArgs e)
        {
            string strCA1;

            if (_Premier_Controle_Effectue_1)
            {
                strCA1 = txt_ca1_L.Text + txt_ca1_0.Text + txt_ca1_1.Text + txt_ca1_2.Text + txt_ca1_3.Text + txt_ca1_4.Text + txt_ca1_5.Text + txt_ca1_6.Text + txt_ca1_7.Text + txt_ca1_8.Text;

                if ((strCA1 ?? "") != (_CA1_Saisie ?? ""))
                {
                    _CA1_Saisie = strCA1;
                    _oCA1 = _oLicenceManager.Declarer_CA(_CA1_Saisie, 1);

                    if (_oCA1.Valide)
                    {
                        lbl_Retour.Text = "";

                        if (_oLicenceManager.LIC_NbParties == 1)
                        {
                            btn_OK.Enabled = true;
                            btn_OK.Focus();
                        }
                        else
                        {
                            CA2_Activer(true, true);
                            txt_ca2_L.Focus();
                        }
                    }
                    else
                    {
                        lbl_Retour.Text = _oCA1.Message_Erreur;
                        btn_OK.Enabled = false;
                    }
                }
            }
        }

        /// <summary>
        /// Leaving the last part-1 box always runs the full validation, which also arms the Leave
        /// check of the other boxes.
        /// </summary>
        private void txt_ca1_8_Leave(object sender, EventArgs e)
        {
            CA1_Valider();
        }

        /// <summary>
        /// Part-2 counterpart of txt_ca1_x_Leave, armed by the first CA2_Valider.
        /// </summary>
        private void txt_ca2_x_Leave(object sender, EventArgs e)
        {
            string strCA2;

            if (_Premier_Controle_Effectue_2)
            {
                strCA2 = txt_ca2_L.Text + txt_ca2_0.Text + txt_ca2_1.Text + txt_ca2_2.Text + txt_ca2_3.Text + txt_ca2_4.Text + txt_ca2_5.Text + txt_ca2_6.Text + txt_ca2_7.Text + txt_ca2_8.Text;

                if ((strCA2 ?? "") != (_CA2_Saisie ?? ""))
                {
                    _CA2_Saisie = strCA2;
                    _oCA2 = _oLicenceManager.Declarer_CA(_CA2_Saisie, 2);

                    if (_oCA2.Valide)
                    {
                        lbl_Retour.Text = "";
                        btn_OK.Enabled = true;
                        btn_OK.Focus();
                    }
                    else
                    {
                        lbl_Retour.Text = _oCA2.Message_Erreur + " (" + _oLocal.GetText(0, "_#0090", "Partie %1", Convert.ToString(2)) + ")";
                        btn_OK.Enabled = false;
                    }
                }
            }
        }

        private void txt_ca2_8_Leave(object sender, EventArgs e)
        {
            CA2_Valider();
        }

        /// <summary>
        /// Filters typed characters. Control keys such as Backspace pass, and base-32 characters
        /// pass (tested in upper case). The letter O in either case is turned into the digit zero,
        /// and anything else is dropped by marking it handled.
        /// </summary>
        private void txt_ca1_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            if (!NumerationTools.IsBase32Char(char.ToUpper(e.KeyChar)) && !char.IsControl(e.KeyChar))
            {
                if (char.ToUpper(e.KeyChar) == 'O')
                    e.KeyChar = '0';
                else
                    e.Handled = true;
            }
        }

        /// <summary>
        /// Ctrl+V is routed to Formulaire_Coller_CA, so a full key pasted into any part-1 box is
        /// spread over all ten boxes.
        /// </summary>
        private void txt_ca1_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            if (e.KeyCode == System.Windows.Forms.Keys.V & e.Control)
            {
                Formulaire_Coller_CA(1);
                e.Handled = true;
            }
        }

        /// <summary>
        /// Same filter as txt_ca1_KeyPress.
        /// </summary>
        private void txt_ca2_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            if (!NumerationTools.IsBase32Char(char.ToUpper(e.KeyChar)) && !char.IsControl(e.KeyChar))
            {
                if (char.ToUpper(e.KeyChar) == 'O')
                    e.KeyChar = '0';
                else
                    e.Handled = true;
            }
        }

        /// <summary>
        /// Ctrl+V in a part-2 box pastes into part 2.
        /// </summary>
        private void txt_ca2_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            if (e.KeyCode == System.Windows.Forms.Keys.V & e.Control)
            {
                Formulaire_Coller_CA(2);
                e.Handled = true;
            }
        }

        private void btn_CollerCA1_Click(object sender, EventArgs e)
        {
            Formulaire_Coller_CA(1);
        }

        private void btn_CollerCA2_Click(object sender, EventArgs e)
        {
            Formulaire_Coller_CA(2);
        }

        private void btn_Fermer_Click(object sender, EventArgs e)
        {
            this.DialogResult = System.Windows.Forms.DialogResult.Cancel;
        }

        /// <summary>
        /// Copies the workstation key string as the manager holds it, dashes included.
        /// </summary>
        private void btn_CopierCP_Click(object sender, EventArgs e)
        {
            Clipboard.SetDataObject(_oLicenceManager.ClePoste.CP);
        }

        /// <summary>
        /// The dialog closes with OK only when the deletion was confirmed and succeeded.
        /// </summary>
        private void btn_Supprimer_Click(object sender, EventArgs e)
        {
            if (CA_Supprimer())
            {
                this.DialogResult = System.Windows.Forms.DialogResult.OK;
            }
        }

        /// <summary>
        /// In creation mode the dialog closes only when CA_Creer succeeds, and otherwise stays open
        /// with its message. In edit mode it closes with OK after CA_Modifier, whether or not the
        /// write worked.
        /// </summary>
        private void btn_OK_Click(object sender, EventArgs e)
        {
            if (_Mode_Creation)
            {
                if (CA_Creer())
                {
                    this.DialogResult = System.Windows.Forms.DialogResult.OK;
                }
            }
            else
            {
                CA_Modifier();
                this.DialogResult = System.Windows.Forms.DialogResult.OK;
            }
        }
    }
}
