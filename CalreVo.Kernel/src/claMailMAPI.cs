using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Text;

namespace CalreVo.Kernel
{
    /// <summary>
    /// Hands a mail to the user's mail program, which opens it for the user to check and send
    /// (frmErreur, when no SMTP server is set). Simple MAPI (mapi32.dll) is Windows only: here the
    /// mail goes through xdg-email (xdg-utils), given a mailto: address with recipients, subject and
    /// body, and the attached files.
    /// </summary>
    public class claMailMAPI
    {
        private const string PROGRAMME_MAIL = "xdg-email";

        private List<string> _Tab_Destinataires = new List<string>();
        private List<string> _Tab_Copies = new List<string>();
        private List<string> _Tab_FichiersJoints = new List<string>();

        public void AddAttachment(string p_Chemin)
        {
            _Tab_FichiersJoints.Add(p_Chemin);
        }

        public void AddRecipientTo(string p_Adresse)
        {
            _Tab_Destinataires.Add(p_Adresse);
        }

        public void AddRecipientCC(string p_Adresse)
        {
            _Tab_Copies.Add(p_Adresse);
        }

        /// <summary>
        /// Opens the mail in the user's mail program; false when that program could not be
        /// started. Empty addresses are left out. The third argument (false at frmErreur's call)
        /// has no meaning given in the repository and is not used.
        /// </summary>
        public bool SendMailPopup(string p_Sujet, string p_Corps, bool p_Option)
        {
            var l_Url = new StringBuilder("mailto:");
            l_Url.Append(f_Liste_Adresses(_Tab_Destinataires));
            l_Url.Append("?subject=").Append(Uri.EscapeDataString(p_Sujet));
            l_Url.Append("&body=").Append(Uri.EscapeDataString(p_Corps));
            if (f_Liste_Adresses(_Tab_Copies).Length > 0)
            {
                l_Url.Append("&cc=").Append(f_Liste_Adresses(_Tab_Copies));
            }

            var l_Arguments = new StringBuilder();
            foreach (string l_Fichier in _Tab_FichiersJoints)
            {
                l_Arguments.Append("--attach \"").Append(l_Fichier).Append("\" ");
            }
            l_Arguments.Append("\"").Append(l_Url).Append("\"");

            try
            {
                Process.Start(new ProcessStartInfo(PROGRAMME_MAIL, l_Arguments.ToString()) { UseShellExecute = false });
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        private static string f_Liste_Adresses(List<string> p_Adresses)
        {
            var l_Liste = new List<string>();
            foreach (string l_Adresse in p_Adresses)
            {
                if (!string.IsNullOrEmpty(l_Adresse) && l_Adresse.Trim().Length > 0)
                    l_Liste.Add(Uri.EscapeDataString(l_Adresse.Trim()));
            }
            return string.Join(",", l_Liste);
        }
    }
}
