using System;

namespace CalreVo.Kernel
{
    /// <summary>
    /// Environment report window (frmErreur's Détails, frmAPropos' Infos système): the window of
    /// frmDetailErreur2, with the report claEnvInfos builds for an error (with its source) or for a
    /// licence.
    /// </summary>
    public class frmInfos : frmDetailErreur2
    {
        public void Formulaire_Configurer(string p_AppName, string p_Version, Exception p_Exception, string p_Source_Exception)
        {
            var Infos = new claEnvInfos();
            Infos.Construire_Infos_Erreur(p_AppName, p_Version, p_Exception, p_Source_Exception);
            txt_Infos.Text = Infos.InfosText;
        }

        public void Formulaire_Configurer(claLicenceManager p_LicenceManager)
        {
            var Infos = new claEnvInfos();
            Infos.Construire_Infos_Licence(ref p_LicenceManager);
            txt_Infos.Text = Infos.InfosText;
        }
    }
}
