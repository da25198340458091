using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using Constants = Microsoft.VisualBasic.Constants;
using Interaction = Microsoft.VisualBasic.Interaction;
using MsgBoxStyle = Microsoft.VisualBasic.MsgBoxStyle;
namespace CalreVo.Kernel
{
	public partial class frmErreur
	{
		private int _SmtpPort;
		private string _Entete_Description;
		private ClaLocalisation _oLocal;
		private Exception _Exception;

		public string AppName
		{
			get
			{
				return _AppName;
			}

			set
			{
				_AppName = value;
			}
		}

		public string Version
		{
			get
			{
				return _Version;
			}

			set
			{
				_Version = value;
			}
		}

		private string _AppName = "";
		private string _Version = "";
		private string _SmtpServer = "";

		/// <summary>
		/// Nom du serveur SMTP pour envoyer les Emails d'anomalie.
		/// </summary>
		/// <returns></returns>
		/// <remarks></remarks>
		public string SmtpServer
		{
			get
			{
				return _SmtpServer;
			}
			set
			{
				_SmtpServer = value;
			}
		}

		/// <summary>
		/// Port utilisé par le serveur SMTP pour envoyer les Emails d'anomalie.
		/// </summary>
		/// <returns></returns>
		/// <remarks></remarks>
		public int SmtpPort
		{
			get
			{
				return _SmtpPort;
			}
			set
			{
				_SmtpPort = value;
			}
		}

		private string _AdminName = "";
		private string _AdminEmail = "";
		private string _UserName = "";
		private string _UserEmail = "";
		private string _SupportEmail = string.Empty;
		private List<string> _Tab_FichiersJoints = new List<string>();

		/// <summary>
		/// Nom de l'administrateur à contacter en cas d'anomalie.
		/// </summary>
		/// <returns></returns>
		/// <remarks></remarks>
		public string AdminName
		{
			get
			{
				return _AdminName;
			}
			set
			{
				_AdminName = value;
			}
		}

		/// <summary>
		/// Email de l'administrateur à contacter en cas d'anomalie.
		/// </summary>
		/// <returns></returns>
		/// <remarks></remarks>
		public string AdminEmail
		{
			get
			{
				return _AdminEmail;
			}
			set
			{
				_AdminEmail = value;
			}
		}

		/// <summary>
		/// Nom de l'utilisateur.
		/// </summary>
		/// <returns></returns>
		/// <remarks></remarks>
		public string UserName
		{
			get
			{
				return _UserName;
			}
			set
			{
				_UserName = value;
			}
		}

		/// <summary>
		/// Email de l'utilisateur à contacter en cas d'anomalie.
		/// </summary>
		/// <returns></returns>
		/// <remarks></remarks>
		public string UserEmail
		{
			get
			{
				return _UserEmail;
			}
			set
			{
				_UserEmail = value;
			}
		}

		/// <summary>
		/// Email du support à contacter en cas d'anomalie.
		/// </summary>
		/// <returns></returns>
		/// <remarks></remarks>
		public string SupportEmail
		{
			get
			{
				return _SupportEmail;
			}
			set
			{
				_SupportEmail = value;
			}
		}

		private string _Organisation = "";

		/// <summary>
		/// Organisation de l'utilisateur.
		/// </summary>
		/// <returns></returns>
		/// <remarks></remarks>
		public string Organisation
		{
			get
			{
				return _Organisation;
			}
			set
			{
				_Organisation = value;
			}
		}

		/// <summary>
		/// Source d'erreur : 
		/// CLA : Classe Métier
		/// CTR : Contrôle IHM
		/// FRM : Formulaire IHM
		/// </summary>
		/// <returns></returns>
		/// <remarks></remarks>
		private string _Source_Exception = "";
		public string Source_Exception
		{
			get
			{
				return _Source_Exception;
			}
			set
			{
				_Source_Exception = value;
			}
		}

		#region "Constructeur"
		public frmErreur() : base()
		{
			InitializeComponent();
			// Runs after InitializeComponent because it sets the text of the controls created
			// there.
			Formulaire_Initialiser();
		}
		#endregion

		private void Formulaire_Initialiser()
		{
			// Must exist before Formulaire_Localiser. Every later text lookup, including
			// Formulaire_Configurer and both send routes, goes through it.
			_oLocal = new ClaLocalisation("calrevo.kernel.vskernel10");
			Formulaire_Localiser();
			// With Continuer hidden and the control box off, the dialog closes only through
			// Abandonner or Escape, and both return DialogResult.Abort.
			btn_OK.Visible = false;
			btn_Abort.Focus();
		}

		private void Formulaire_Localiser()
		{
			box_Message.Text = _oLocal.GetText(0, "_#0165", "Message");
			box_Declaration.Text = _oLocal.GetText(0, "_#0166", "Rapport d'erreur");
			btn_OK.Text = _oLocal.GetText(0, "_#0004", "Continuer");
			btn_Abort.Text = _oLocal.GetText(0, "_#0167", "Quitter");
			btn_Details.Text = _oLocal.GetText(0, "_#0265", "Détails") + "…";
			btn_Envoyer.Text = _oLocal.GetText(0, "_#0266", "Envoyer le rapport d'erreur") + "…";
			// Three localised lines joined by CRLF. They are shown in lbl_Declaration and reused
			// as the head of the MAPI mail body.
			_Entete_Description = _oLocal.GetText(0, "_#0042", "Madame, monsieur,");
			_Entete_Description = _Entete_Description + Constants.vbCrLf + _oLocal.GetText(0, "_#0267", "Afin d'améliorer la qualité de nos produits, pouvez-vous nous indiquer les actions réalisées qui ont induit cette anomalie ?");
			_Entete_Description = _Entete_Description + Constants.vbCrLf + _oLocal.GetText(0, "_#0056", "Par avance merci.");
		}

		/// <summary>
		/// Call after AppName and SmtpServer are set and before showing, since the title and the
		/// SMTP notice read them here. p_Exception must not be null because its Message is read
		/// directly; it is kept for Details and for the report.
		/// </summary>
		public void Formulaire_Configurer(Exception p_Exception)
		{
			// Mémorisation de l'exception
			_Exception = p_Exception;
			// Fenêtre
			Text = _oLocal.GetText(0, "_#0168", "Erreur logicielle %1", _AppName);
			lbl_Message.Text = _Exception.Message;
			lbl_Declaration.Text = _Entete_Description;
			// Same test as btn_Envoyer_Click, so keep the two in step. More than four characters
			// after trimming means SMTP, so "smtp" or "  ab  " counts as unset and the MAPI route
			// is used.
			if (_SmtpServer.Trim().Length > 4)
			{
				lbl_Declaration.Text += " " + _oLocal.GetText(0, "_#0035", "Vous devez disposer d'une connexion Internet active et votre administrateur doit avoir au préalable configuré un serveur smtp valide.");
			}
		}

		/// <summary>
		/// Paths are kept in order, duplicates included, and only f_EnvoiMailMapi attaches them.
		/// </summary>
		public void AddFile(string p_strPath)
		{
			_Tab_FichiersJoints.Add(p_strPath);
		}

		/// <summary>
		/// Lit les paramètres de VSKernel.dat dont certains sont global au kernel.
		/// </summary>
		/// <remarks></remarks>
		private void f_Lire_Kernel_dat()
		{
			// Reads Mail/Maintenance from VSKernel.dat in the application folder, with an empty
			// string as default.
			var oVs = new claXmlIniManager("VSKernel.dat", eXmlIniLocation.ApplicationFolder);
			_SupportEmail = oVs.GetValue("Mail", "Maintenance", "");
			oVs = null;
		}

		/// <summary>
		/// Envoi l'email d'erreur par SMTP.
		/// </summary>
		/// <remarks></remarks>
		private void f_EnvoiMailSmtp()
		{
			var oEmail = new claMailService();
			string l_strMsg;

			// Infos sur l'environnement 
			var oEnvInfos = new claEnvInfos();

			// Corps de l'email 
			oEnvInfos.Construire_Infos_Erreur(_AppName, _Version, _Exception, "");

			// Construit un email automatiquement 
			// - adresse de sérialisation des erreurs
			oEmail.SmtpServer = _SmtpServer;
			oEmail.SmtpPort = _SmtpPort;
			// The support address is both sender and main recipient.
			oEmail.From = _SupportEmail;
			oEmail.To = _SupportEmail;
			oEmail.Cc = _AdminEmail;
			// The user address is appended to the admin copy list, with ';' only when the list is
			// already non-empty. Admin A and user U give "A;U"; with no admin the result is "U".
			if (_UserEmail.Length > 0)
			{
				if (oEmail.Cc.Length > 0)
				{
					oEmail.Cc += (";");
				}
				oEmail.Cc += _UserEmail;
			}
			oEmail.Bcc = "";
			// Subject layout: "Anomalie <app> <version> [<organisation>] <user> sur [<machine>] le
			// <time>". The bracketed organisation is left out when empty.
			oEmail.Subject = "Anomalie " + _AppName + " " + _Version;
			if (_Organisation.Length > 0)
			{
				oEmail.Subject += " [" + _Organisation + "]";
			}
			oEmail.Subject += " " + _UserName;
			oEmail.Subject += " sur [" + Environment.MachineName + "] le " + DateTime.Now.ToString("dd/MM/yyy à HH:mm");
			// The user's description comes first, then a blank line, then the environment report.
			oEmail.Body = txt_Description.Text + "\r\n\r\n";
			oEmail.Body += oEnvInfos.InfosText;

			// - affiche une fenêtre de confirmation permettant d'envoyer un Email ou d'en saisir manuellement un
			if (oEmail.ShowMailPreview_Error())
			{
				// - met le curseur en mode sablier
				Cursor.Current = Cursors.WaitCursor;

				// - envoi l'email automatique
				if (oEmail.Send())
				{
					string l_strTexte = _oLocal.GetText(0, "_#0171", "Un email a été envoyé avec succès.");
					l_strMsg = _oLocal.GetText(0, "_#0172", "Envoi du rapport d'erreur");
					// The cursor is restored before each message box so the hourglass does not
					// stay while the box waits.
					Cursor.Current = Cursors.Default;
					Interaction.MsgBox(l_strTexte, MsgBoxStyle.Information, l_strMsg);
				}
				else
				{
					// A failure without the transport flag shows no message; only the cursor is
					// restored.
					if (oEmail.Flag_erreur_transport)
					{
						string l_strTexte = _oLocal.GetText(0, "_#0173", "La connexion avec le serveur de messagerie a échoué.") + "\r\n" + _oLocal.GetText(0, "_#0174", "L'email n'a pas pu être envoyé.");
						l_strMsg = _oLocal.GetText(0, "_#0172", "Envoi du rapport d'erreur");
						Cursor.Current = Cursors.Default;
						Interaction.MsgBox(l_strTexte, MsgBoxStyle.Critical, l_strMsg);
					}
					else
					{
						Cursor.Current = Cursors.Default;
					}
				}
			}
		}

		/// <summary>
		/// Envoi l'email d'erreur par MAPI.
		/// </summary>
		/// <remarks></remarks>
		private void f_EnvoiMailMapi()
		{
			var oMapi = new claMailMAPI();
			var oEnvInfos = new claEnvInfos();
			string l_Subject = string.Empty;
			string l_Body = string.Empty;

			// Ajoute le rapport d'anomalie en fichier joint
			oEnvInfos.Construire_Infos_Erreur(_AppName, _Version, _Exception, "");
			try
			{
				// One fixed name per application in the temp folder. Any earlier copy is deleted
				// first so the attachment holds only this report.
				string l_FilErr = System.IO.Path.GetTempPath() + @"\" + _AppName + ".error.email.txt";
				if (File.Exists(l_FilErr))
				{
					File.Delete(l_FilErr);
				}

				StreamWriter oSw = File.CreateText(l_FilErr);
				oSw.Write(oEnvInfos.InfosText);
				oSw.Close();
				oMapi.AddAttachment(l_FilErr);
				foreach (string l_Fichier in _Tab_FichiersJoints)
					oMapi.AddAttachment(l_Fichier);

				l_Body = _Entete_Description + Constants.vbCrLf + Constants.vbCrLf + txt_Description.Text;
			}
			catch (Exception)
			{
				// If writing or attaching fails, the environment report goes into the body
				// instead, so it is not lost from the message.
				l_Body = _Entete_Description + Constants.vbCrLf + Constants.vbCrLf + txt_Description.Text;
				l_Body += Constants.vbCrLf + Constants.vbCrLf + oEnvInfos.InfosText;
			}

			// Adresse du mainteneur
			oMapi.AddRecipientTo(_SupportEmail);
			// Adresse de l'utilisateur
			oMapi.AddRecipientTo(_UserEmail);
			// Ajoute l'administrateur en Cc
			oMapi.AddRecipientCC(_AdminEmail);
			l_Subject = "Anomalie " + _AppName + " " + _Version;
			if (_Organisation.Length > 0)
			{
				l_Subject = l_Subject + " [" + _Organisation + "]";
			}

			l_Subject = l_Subject + " " + _UserName;
			l_Subject = l_Subject + " sur [" + Environment.MachineName + "] le " + DateTime.Now.ToString("dd/MM/yyyy à HH:mm");
			oMapi.SendMailPopup(l_Subject, l_Body, false);
		}

		private void btn_Abort_Click(object sender, EventArgs e)
		{
			DialogResult = DialogResult.Abort;
		}

		/// <summary>
		/// KeyPreview is on in the designer, so Escape reaches the form even when a child control
		/// has focus.
		/// </summary>
		protected override void OnKeyDown(KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Escape)
			{
				DialogResult = DialogResult.Abort;
			}
		}

		private void btn_Details_Click(object sender, EventArgs e)
		{
			var l_frmDetails = new frmInfos();
			l_frmDetails.Formulaire_Configurer(_AppName, _Version, _Exception, _Source_Exception);
			l_frmDetails.ShowDialog();
			// ShowDialog does not dispose the form when it closes, so it is disposed here.
			l_frmDetails.Dispose();
			l_frmDetails = null;
		}

		private void btn_Envoyer_Click(object sender, EventArgs e)
		{
			// Lecture des paramètres globaux 
			if (string.IsNullOrEmpty(_SupportEmail))
			{
				// Read only when no support address was given, so a value set through SupportEmail
				// takes precedence over the file. Both routes send to this address.
				f_Lire_Kernel_dat();
			}

			// Création de l'email de remonte d'erreur
			if (_SmtpServer.Trim().Length > 4)
			{
				f_EnvoiMailSmtp();
			}
			else
			{
				f_EnvoiMailMapi();
			}
		}
	}
}
