/*
 * Valider_User and Verifier_Licence both start with f_Controler_Licence, which clears Valide,
 * Message_Erreur and Texte_Statut, so these properties only describe the last call. That check
 * stops at once when the licence object is not valid itself. Valider_User then chooses the kind of
 * slot, records the user with Attribuer_User and writes the file, while Verifier_Licence only
 * reads the end date already stored for the user. Every refusal goes through f_Refuser, which puts
 * the same text in both the error and the status.
 */
using System;
using System.Collections.Generic;

namespace CalreVo.Kernel
{
    /// <summary>
    /// One machine/login pair of a named licence. Valider_User takes or renews its accreditation
    /// in the open licence file, for SLN_DAC months: a permanent slot while one is free, else a
    /// temporary one up to the end of the temporary keys. Verifier_Licence only tests it.
    /// </summary>
    public class claUserLN
    {
        private string _Machine;
        private string _Login;
        /// <summary>
        /// Months added to today to get the accreditation end date. With the default 1, a user
        /// validated today is held for one calendar month.
        /// </summary>
        private int _SLN_DAC = 1;
        private bool _Valide;
        private string _Message_Erreur = "";
        private string _Texte_Statut = "";
        private ClaLocalisation _oLocal = new ClaLocalisation("calrevo.kernel.renbetec");

        public claUserLN(string p_Machine, string p_Login)
        {
            _Machine = p_Machine;
            _Login = p_Login;
        }

        public int SLN_DAC
        {
            get { return _SLN_DAC; }
            set { _SLN_DAC = value; }
        }

        public bool Valide
        {
            get { return _Valide; }
        }

        public string Message_Erreur
        {
            get { return _Message_Erreur; }
        }

        public string Texte_Statut
        {
            get { return _Texte_Statut; }
        }

        public void Valider_User(ClaLicenceNommee p_oLicence)
        {
            if (!f_Controler_Licence(p_oLicence))
            {
                return;
            }

            Dictionary<string, string> user = p_oLicence.Chercher_User(_Machine, _Login);
            bool temporaire;
            // A user who is still current keeps the kind of slot it already has, even when no slot
            // is free, so a renewal never needs a spare slot. The temporary flag is stored as the
            // text of a bool.
            if (user != null && ClaLicenceNommee.f_User_En_Cours(user))
            {
                temporaire = user[ClaLicenceNommee.KEY_TEMPORAIRE] == true.ToString();
            }
            else if (p_oLicence.Get_Nb_Users_Pris(false, false) < p_oLicence.NU_Perm)
            {
                temporaire = false;
            }
            else if (p_oLicence.Get_Nb_Users_Pris(false, true) < p_oLicence.NU_Temp && p_oLicence.DL_Date >= DateTime.Today)
            {
                temporaire = true;
            }
            else
            {
                f_Refuser(_oLocal.GetText(0, "_#0075", "Plus de licence disponible sur le serveur, veuillez contacter votre administrateur"));
                return;
            }

            DateTime dateFin = DateTime.Today.AddMonths(_SLN_DAC);
            // Only temporary slots are capped. Example: with SLN_DAC 3 and temporary keys that end
            // in one month, the end date is the keys' end and not three months from now.
            if (temporaire && p_oLicence.DL_Date < dateFin)
            {
                dateFin = p_oLicence.DL_Date;
            }
            p_oLicence.Attribuer_User(_Machine, _Login, temporaire, dateFin);

            // Valide becomes true only after the file has been written. A failed write reports the
            // licence's own error message.
            if (!p_oLicence.Ecrire_Fichier_Licence(false))
            {
                f_Refuser(p_oLicence.Message_Erreur);
                return;
            }
            _Valide = true;
            _Texte_Statut = _oLocal.GetText(0, "_#0384", "Licence nommée jusqu'au %1", dateFin.ToShortDateString());
        }

        public void Verifier_Licence(ClaLicenceNommee p_oLicence)
        {
            if (!f_Controler_Licence(p_oLicence))
            {
                return;
            }
            Dictionary<string, string> user = p_oLicence.Chercher_User(_Machine, _Login);
            if (user == null || !ClaLicenceNommee.f_User_En_Cours(user))
            {
                f_Refuser(_oLocal.GetText(0, "_#0385", "Aucune licence n'est attribuée à cet utilisateur."));
                return;
            }
            _Valide = true;
            _Texte_Statut = _oLocal.GetText(0, "_#0384", "Licence nommée jusqu'au %1", DateTimeTools.ISOToDateTime(user[ClaLicenceNommee.KEY_DATE_FIN]).ToShortDateString());
        }

        private bool f_Controler_Licence(ClaLicenceNommee p_oLicence)
        {
            _Valide = false;
            _Message_Erreur = "";
            _Texte_Statut = "";
            if (!p_oLicence.Valide)
            {
                // Uses the licence's status text when the licence set no error message.
                f_Refuser(p_oLicence.Message_Erreur.Length > 0 ? p_oLicence.Message_Erreur : p_oLicence.Texte_Statut);
                return false;
            }
            return true;
        }

        private void f_Refuser(string p_Message)
        {
            _Valide = false;
            _Message_Erreur = p_Message;
            _Texte_Statut = p_Message;
        }
    }
}
