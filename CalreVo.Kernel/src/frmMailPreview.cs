using System;
using System.Windows.Forms;

namespace CalreVo.Kernel
{
	public partial class frmMailPreview
	{
		#region "Propriétés"
		/// <summary>
		/// Set only by OK; Annuler leaves the previous value unchanged.
		/// </summary>
		public string Comment
		{
			get
			{
				return _Comment;
			}

			set
			{
				_Comment = value;
			}
		}

		private string _Comment = "";
		private ClaLocalisation _Local;
		#endregion

		#region "Constructeur"
		/// <summary>
		/// Déclaration du constructeur du formulaire de saisie de l'email d'erreur.
		/// </summary>
		/// <remarks></remarks>
		public frmMailPreview() : base()
		{
			InitializeComponent();
			Formulaire_Initialiser();
		}
		#endregion

		#region "Procédures, fonctions privées"

		/// <summary>
		/// Procédure Privée utilisée par le constructeur avant d'afficher le formulaire.
		/// </summary>
		/// <remarks></remarks>
		private void Formulaire_Initialiser()
		{
			_Local = new ClaLocalisation("calrevo.kernel.vskernel10");
			Formulaire_Localiser();
			Txt_Comment.Focus();
		}

		/// <summary>
		/// Procédure Privée utilisée par le constructeur avant d'afficher le formulaire.
		/// </summary>
		/// <remarks></remarks>
		private void Formulaire_Localiser()
		{
			Text = _Local.GetText(0, "_#0159", "Envoi d'un email");
			btn_OK.Text = _Local.GetText(0, "_#0160", "OK");
			btn_Annuler.Text = _Local.GetText(0, "_#0161", "Annuler");
		}
		#endregion

		#region "Procédures, fonctions publiques"
		/// <summary>
		/// Procédure publique appellée avant l'affichage du formulaire,
		/// pour spécifier le corps de l'email et ses destinataires.
		/// </summary>
		/// <remarks></remarks>
		public void Formulaire_Configurer_Erreur(string p_Body, string p_destinataire, string p_copie)
		{
			// %1 is replaced by the recipient list.
			lbl_Titre.Text = _Local.GetText(0, "_#0162", "Un email va être envoyé à : %1.", p_destinataire) + "\r\n";
			// The copy line appears only when p_copie is longer than three characters; otherwise
			// blank lines keep the prompt in the same place. p_copie must not be null.
			if (p_copie.Length > 3)
			{
				lbl_Titre.Text += _Local.GetText(0, "_#0163", "Les adresses suivantes recevront une copie : %1", p_copie) + "\r\n\r\n";
			}
			else
			{
				lbl_Titre.Text += "\r\n\r\n";
			}
			lbl_Titre.Text += _Local.GetText(0, "_#0164", "Vous pouvez ajouter un commentaire décrivant votre activité au moment de l'anomalie") + " :";
			// Cleared so a reused instance does not carry an earlier comment.
			Txt_Comment.Text = "";
			txt_Body.Text = p_Body;
		}
		#endregion

		#region "Evènements Système"
		private void btn_OK_Click(object sender, EventArgs e)
		{
			// Mémoriser le commentaire pour l'email
			_Comment = Txt_Comment.Text;
			DialogResult = DialogResult.OK;
		}

		private void btn_Annuler_Click(object sender, EventArgs e)
		{
			// Annuler returns Abort, not Cancel, so callers must test for Abort.
			DialogResult = DialogResult.Abort;
		}
		#endregion

	}
}
