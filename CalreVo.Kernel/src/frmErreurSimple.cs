using System;
using System.Diagnostics;
using System.Windows.Forms;

namespace CalreVo.Kernel
{
	public partial class frmErreurSimple
	{
		#region "Propriétés"
		private claException _oException;
		private string _titre;
		private string _code_erreur;
		private bool _isDetailVisible;

		/// <summary>
		/// Typed object but stored as claException; assigning any other type throws
		/// InvalidCastException.
		/// </summary>
		public object exception
		{
			get
			{
				return _oException;
			}
			set
			{
				_oException = (claException)value;
			}
		}
		#endregion

		#region "Constructeur"
		public frmErreurSimple() : base()
		{
			InitializeComponent();
			_isDetailVisible = false;
		}
		#endregion

		#region "Procédures, fonctions privées"

		/// <summary>
		/// Procédure privée d'initialisation du formulaire : retourne toujours false.
		/// </summary>
		/// <remarks></remarks>
		private bool Formulaire_Initialiser()
		{
			return false;
		}
		#endregion

		#region "Procédures, fonctions publiques"

		/// <summary>
		/// Configuration de la fenêtre qui affiche les erreurs 'non catchées'.
		/// </summary>
		/// <remarks></remarks>
		public bool Formulaire_Configurer()
		{
			// exception and _titre must be set first, since Message, Code_Erreur, StackTrace and
			// nomFonction are read directly.
			lbl_Message.Text = _oException.Message;
			Text = _titre;

			// An empty code hides the label instead of leaving the designer placeholder visible.
			if (_oException.Code_Erreur.Length > 0)
			{
				lbl_Code_Erreur.Text = _oException.Code_Erreur;
			}
			else
			{
				lbl_Code_Erreur.Visible = false;
			}

			// Details are the function name, then the stack trace on its own line. When both are
			// empty the Details button is hidden.
			lbl_details.Text = _oException.nomFonction;
			if (_oException.StackTrace.Length > 0)
			{
				lbl_details.Text += "\r\n" + _oException.StackTrace;
			}

			if (lbl_details.Text.Length == 0)
			{
				btn_Details.Visible = false;
			}
			return true;
		}

		/// <summary>
		/// Procédure publique et statique d'affichage d'une erreur.
		/// </summary>
		/// <param name="p_exception"></param>
		/// <param name="p_titre"></param>
		/// <remarks></remarks>
		public static void afficherErreur(ref claException p_exception, string p_titre)
		{
			// Overloads without an owner pass null to ShowDialog.
			Form frmOwner = null;
			afficherErreur(ref frmOwner, ref p_exception, p_titre);
		}

		/// <summary>
		/// Procédure publique et statique d'affichage d'une erreur.
		/// </summary>
		/// <param name="p_exception"></param>
		/// <param name="p_titre"></param>
		/// <remarks></remarks>
		public static void afficherErreur(ref Form p_owner, ref claException p_exception, string p_titre)
		{
			// Instanciation du formulaire d'affichage
			var frm = new frmErreurSimple();

			// Passage en paramètre de l'instance claException.
			frm.exception = p_exception;
			// _titre is private but reachable here because this static method belongs to the same
			// class.
			frm._titre = p_titre;

			// Configuration l'instance du formulaire
			frm.Formulaire_Configurer();

			// Affichage de l'instance du formulaire
			frm.ShowDialog(p_owner);

			// Retour mémoire
			frm.Dispose();
		}

		/// <summary>
		/// Procédure publique et statique d'affichage d'une erreur.
		/// </summary>
		/// <param name="p_Logiciel"></param>
		/// <param name="p_Domaine"></param>
		/// <param name="p_code_erreur"></param>
		/// <param name="p_message"></param>
		/// <param name="p_titre"></param>
		/// <remarks></remarks>
		public static void afficherErreur(ref int p_Logiciel, int p_Domaine, string p_code_erreur, string p_message, string p_titre)
		{
			Form frmOwner = null;
			afficherErreur(ref frmOwner, ref p_Logiciel, p_Domaine, p_code_erreur, p_message, p_titre);
		}

		/// <summary>
		/// Procédure publique et statique d'affichage d'une erreur.
		/// </summary>
		/// <param name="p_Logiciel"></param>
		/// <param name="p_Domaine"></param>
		/// <param name="p_code_erreur"></param>
		/// <param name="p_message"></param>
		/// <param name="p_titre"></param>
		/// <remarks></remarks>
		public static void afficherErreur(ref Form p_owner, ref int p_Logiciel, int p_Domaine, string p_code_erreur, string p_message, string p_titre)
		{
			// Instanciation du formulaire d'affichage
			var frm = new frmErreurSimple();

			// Passage en paramètre de l'instance claException.
			frm.exception = new claException(p_Logiciel, p_Domaine, p_code_erreur, p_message);
			frm._titre = p_titre;

			// Configuration l'instance du formulaire
			frm.Formulaire_Configurer();

			// Affichage de l'instance du formulaire
			frm.ShowDialog(p_owner);

			// Retour mémoire
			frm.Dispose();
		}
		#endregion

		#region "Evènements Système"
		private void btn_ok_Click(object sender, EventArgs e)
		{
			Close();
		}

		private void btn_Details_Click(object sender, EventArgs e)
		{
			AutoSizeMode = AutoSizeMode.GrowAndShrink;
			// Each click toggles the details box, which starts hidden.
			lbl_details.Visible = !lbl_details.Visible;
		}
		#endregion
	}
}
