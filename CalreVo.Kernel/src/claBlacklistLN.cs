/*
 * Checks a named licence and its activation codes against a decrypted blacklist file, but only for
 * licences whose LIC_IL is 1 or 3. Verifier_cle_SLN must run first. It stores the licence and
 * loads the file through the base class. It then checks that the file matches the licence type and
 * the executable version, and looks the station key up, recording error codes and the BL_CP flag
 * on the licence. After that, Verifier_CA_SLN tests an activation code against the loaded list,
 * and Verifier_CA_Trace tests one against a string the caller supplies.
 */
using System;
using System.Diagnostics;
using Microsoft.VisualBasic;
using System.Windows.Forms;

namespace CalreVo.Kernel
{
    public class claBlacklistLN : claBlacklistRoot
    {
        /// <summary>
        /// Set by Verifier_cle_SLN and read by both private helpers, so those helpers cannot run
        /// before it.
        /// </summary>
        private ClaLicenceNommee _oLicenceNommee;

        public claBlacklistLN() { }

        /// <summary>
        /// Returns an empty string until a blacklist has been read, then the file's own
        /// FileVersion, both typed as object.
        /// </summary>
        public object FileVersion
        {
            get
            {
                if (_oXMLBlacklist == null)
                {
                    return "";
                }
                else
                {
                    return _oXMLBlacklist.Body.FileVersion;
                }
            }
        }

        public bool Verifier_cle_SLN(ClaLicenceNommee p_oLicence)
        {
            _oLicenceNommee = p_oLicence;

            if (p_oLicence.LIC_IL == 1 | p_oLicence.LIC_IL == 3)//Locale ou réseau
            {
                _Actif = true;
            }
            else
            {
                // Other licence types skip the blacklist entirely and count as passing, so the
                // file stays unread.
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

        public bool Verifier_CA_SLN(ClaCleActivation p_oCA)
        {
            bool retour = true;

            // Without a loaded list the code passes unchecked.
            if (_oXMLBlacklist == null) return retour;

            // Only valid, non-temporary codes whose Partie is 1 are looked up, and the lookup is a
            // substring test on the list text, so a code contained in a longer entry also matches.
            if (p_oCA.Valide &&
                p_oCA.Partie == 1 &&
                p_oCA.Temporaire == false &&
                _oXMLBlacklist.Body.CA_SLN.Text.Contains(p_oCA.CA_Clean))
            {
                p_oCA.Declarer_CA_Desactivee();
                retour = false;
            }

            return retour;
        }

        /// <summary>
        /// Same test as Verifier_CA_SLN, but against p_Trace_CA_BL rather than the loaded file, so
        /// it works before any read; the string must not be null.
        /// </summary>
        public bool Verifier_CA_Trace(ClaCleActivation p_oCA, string p_Trace_CA_BL)
        {
            bool retour = true;

            if (p_oCA.Valide &&
                p_oCA.Partie == 1 &&
                p_oCA.Temporaire == false &&
                (p_Trace_CA_BL.Contains(p_oCA.CA_Clean)))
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
                fr_Lire_Fichier_XML_Blacklist(_oLicenceNommee.LIC_IL);
            }
            catch (Exception ex)
            {
                // Every failure here clears BL_CP, so a file that cannot be read, belongs to
                // another licence type or fails the version check leaves the key unflagged.
                _oLicenceNommee.Set_Message_Erreur_Licence("E#0505", ex.Message);
                _oLicenceNommee.BL_CP = false;
                return false;
            }

            //Le fichier blacklist ne correspond pas à la licence!
            if (_oXMLBlacklist.Body.IL != _oLicenceNommee.LIC_IL)
            {
                _oLicenceNommee.Set_Message_Erreur_Licence("E#0506", "");
                _oLicenceNommee.BL_CP = false;
                return false;
            }

            FileVersionInfo versions = FileVersionInfo.GetVersionInfo(Application.ExecutablePath);

            //On compare sur la premiere partie du fileversion pas sur le complet
            if (StringTools.Comparer_Versions(_oXMLBlacklist.Body.FileVersion, versions.FileVersion, 3) == 1)
            {
                _oLicenceNommee.Set_Message_Erreur_Licence("E#0507", "");
                _oLicenceNommee.BL_CP = false;
                return false;
            }

            // Reached only after the read, licence-type and version checks all pass.
            _Fichier_Charge = true;
            return true;
        }

        private bool f_Verifier_cle_Blacklist()
        {
            // A listed key sets BL_CP on the licence, so the blacklisted state lasts beyond this
            // call.
            if (_oXMLBlacklist.Body.Keys_SLN.Text.Contains(_oLicenceNommee.ClePoste.CP_Clean))
            {
                _oLicenceNommee.BL_CP = true;
                _oLicenceNommee.ClePoste.Set_Error("E#0502");
                _oLicenceNommee.Set_Message_Erreur_Licence("E#0502", _oLicenceNommee.ClePoste.CP);
                return false;
            }
            else
            {
                if (_oLicenceNommee.BL_CP)//on était blacklisté et on ne l'est plus
                {
                    // A key that has left the list is still rejected unless this comparison of the
                    // licence's BL_FileVersion against the file's version returns 1; only then is
                    // BL_CP cleared.
                    if (StringTools.Comparer_Versions(_oLicenceNommee.BL_FileVersion, _oXMLBlacklist.Body.FileVersion, 0) < 1)
                    {
                        //la licence est blacklistée pour une version inférieure ou égale à la version du fichier blacklist
                        _oLicenceNommee.ClePoste.Set_Error("E#0502");
                        _oLicenceNommee.Set_Message_Erreur_Licence("E#0502", _oLicenceNommee.ClePoste.CP);
                        return false;
                    }
                    _oLicenceNommee.BL_CP = false;
                }
            }

            return true;
        }
    }
}
