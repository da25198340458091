using System;
using System.Net.Mail;
using System.Text;
using System.Windows.Forms;

namespace CalreVo.Kernel
{
    /// <summary>
    /// Error report mail over SMTP (frmErreur): the report is shown in frmMailPreview, then sent
    /// through System.Net.Mail. Address lists are separated by ';' or ','.
    /// </summary>
    public class claMailService
    {
        private string _SmtpServer = "";
        private int _SmtpPort = 25;
        private string _From = "";
        private string _To = "";
        private string _Cc = "";
        private string _Bcc = "";
        private string _Subject = "";
        private string _Body = "";
        private bool _Flag_erreur_transport = false;

        public string SmtpServer
        {
            get { return _SmtpServer; }
            set { _SmtpServer = value; }
        }

        public int SmtpPort
        {
            get { return _SmtpPort; }
            set { _SmtpPort = value; }
        }

        public string From
        {
            get { return _From; }
            set { _From = value; }
        }

        public string To
        {
            get { return _To; }
            set { _To = value; }
        }

        public string Cc
        {
            get { return _Cc; }
            set { _Cc = value; }
        }

        public string Bcc
        {
            get { return _Bcc; }
            set { _Bcc = value; }
        }

        public string Subject
        {
            get { return _Subject; }
            set { _Subject = value; }
        }

        public string Body
        {
            get { return _Body; }
            set { _Body = value; }
        }

        /// <summary>
        /// Set by Send when the SMTP server could not be reached or broke off the dialogue.
        /// </summary>
        public bool Flag_erreur_transport
        {
            get { return _Flag_erreur_transport; }
        }

        /// <summary>
        /// Shows the mail in frmMailPreview; true on OK, whose comment then heads the body. The
        /// preview's Annuler answers Abort.
        /// </summary>
        public bool ShowMailPreview_Error()
        {
            var oPreview = new frmMailPreview();
            oPreview.Formulaire_Configurer_Erreur(_Body, _To, _Cc);
            bool l_Ok = oPreview.ShowDialog() == DialogResult.OK;
            if (l_Ok && oPreview.Comment.Length > 0)
            {
                _Body = oPreview.Comment + "\r\n\r\n" + _Body;
            }
            oPreview.Dispose();
            return l_Ok;
        }

        /// <summary>
        /// Envoi de l'email par le serveur SMTP ; faux en cas d'échec.
        /// </summary>
        public bool Send()
        {
            _Flag_erreur_transport = false;
            try
            {
                using var oMessage = new MailMessage();
                oMessage.From = new MailAddress(_From);
                f_Ajouter_Adresses(oMessage.To, _To);
                f_Ajouter_Adresses(oMessage.CC, _Cc);
                f_Ajouter_Adresses(oMessage.Bcc, _Bcc);
                oMessage.Subject = _Subject;
                oMessage.SubjectEncoding = Encoding.UTF8;
                oMessage.Body = _Body;
                oMessage.BodyEncoding = Encoding.UTF8;
                using var oClient = new SmtpClient(_SmtpServer, _SmtpPort);
                oClient.Send(oMessage);
                return true;
            }
            catch (SmtpFailedRecipientException)
            {
                // Le serveur a répondu mais refusé un destinataire
                return false;
            }
            catch (SmtpException)
            {
                _Flag_erreur_transport = true;
                return false;
            }
            catch (Exception)
            {
                return false;
            }
        }

        private static void f_Ajouter_Adresses(MailAddressCollection p_Liste, string p_Adresses)
        {
            foreach (string l_Adresse in p_Adresses.Split(';', ','))
            {
                if (l_Adresse.Trim().Length > 0)
                    p_Liste.Add(new MailAddress(l_Adresse.Trim()));
            }
        }
    }
}
