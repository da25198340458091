/*
 * Checks a single-station licence and its activation codes against the decrypted blacklist file,
 * for licences whose LIC_IL is 1 or 3. Verifier_cle_Monoposte stores the licence and loads the
 * file through the base class. It then checks that the file matches the licence type and
 * executable version, and looks the station key up in Keys_CP. Verifier_CA_Monoposte afterwards
 * tests an activation code against CA_Mono. No blacklisted state is kept on the licence, so a key
 * removed from the list passes on the next check.
 */
using System;
using System.Diagnostics;
using Microsoft.VisualBasic;
using System.Windows.Forms;

namespace CalreVo.Kernel
{
    public class claBlacklistMono : claBlacklistRoot
    {
        private ClaLicence _oLicence;

        public claBlacklistMono() { }

        public bool Verifier_cle_Monoposte(ClaLicence p_oLicence)
        {
            _oLicence = p_oLicence;

            if (p_oLicence.LIC_IL == 1 | p_oLicence.LIC_IL == 3)//Locale ou réseau
            {
                _Actif = true;
            }
            else
            {
                // Other licence types count as passing and no file is read, which leaves
                // _Fichier_Charge false.
                _Actif = false;
                return true;
            }

            if (!f_Lire_Fichier_Blacklist())
            {
                return false;
            }

            if (!f_Verifier_cle_Blacklist())
            {
                return false;
            }

            return true;
        }

        public bool Verifier_CA_Monoposte(ClaCleActivation p_oCA)
        {
            bool retour = true;

            // Passes when no list is loaded, for example when Verifier_cle_Monoposte was never
            // called.
            if (_oXMLBlacklist == null) return retour;

            // The code must be valid, non-temporary and have Partie 1, and any substring match in
            // the CA_Mono text deactivates it.
            if (p_oCA.Valide &&
                p_oCA.Partie == 1 &&
                p_oCA.Temporaire == false &&
                _oXMLBlacklist.Body.CA_Mono.Text.Contains(p_oCA.CA_Clean))
            {
                p_oCA.Declarer_CA_Desactivee();
                retour = false;
            }

            return retour;
        }

        private bool f_Lire_Fichier_Blacklist()
        {
            try
            {
                fr_Lire_Fichier_XML_Blacklist(_oLicence.LIC_IL);
            }
            catch (Exception ex)
            {
                // The exception message from the base reader becomes the detail of error E#0505.
                _oLicence.Set_Message_Erreur_Licence("E#0505", ex.Message);
                return false;
            }

            //Le fichier blacklist ne correspond pas à la licence!
            if (_oXMLBlacklist.Body.IL != _oLicence.LIC_IL)
            {
                _oLicence.Set_Message_Erreur_Licence("E#0506", "");
                return false;
            }

            FileVersionInfo versions = FileVersionInfo.GetVersionInfo(Application.ExecutablePath);

            //On compare sur la premiere partie du fileversion pas sur le complet
            if (StringTools.Comparer_Versions(_oXMLBlacklist.Body.FileVersion, versions.FileVersion, 3) == 1)
            {
                _oLicence.Set_Message_Erreur_Licence("E#0507", "");
                return false;
            }

            _Fichier_Charge = true;
            return true;
        }

        private bool f_Verifier_cle_Blacklist()
        {
            // The station key is matched as a substring of the Keys_CP text and reported with
            // E#0501, together with the key as shown by CP.
            if (_oXMLBlacklist.Body.Keys_CP.Text.Contains(_oLicence.ClePoste.CP_Clean))
            {
                _oLicence.ClePoste.Set_Error("E#0501");
                _oLicence.Set_Message_Erreur_Licence("E#0501", _oLicence.ClePoste.CP);
                return false;
            }

            return true;
        }
    }
}
