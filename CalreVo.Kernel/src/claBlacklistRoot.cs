/*
 * Shared base for the blacklist checks. It holds the deserialized list, the file path and the
 * loaded and active flags that the subclasses set. fr_Lire_Fichier_XML_Blacklist finds the file
 * next to the executable, decrypts it into memory with ClaCryptographie and deserializes the
 * result as claXMLBlacklist. Each failing step throws a plain Exception whose message names the
 * step.
 */
using System;
using System.IO;
using System.Xml.Serialization;
using Microsoft.VisualBasic;
using System.Windows.Forms;

namespace CalreVo.Kernel
{
    public abstract class claBlacklistRoot
    {
        protected claXMLBlacklist _oXMLBlacklist;
        protected string _Path_Fichier_Blacklist;
        /// <summary>
        /// Set to true by a subclass only after a read passes all its checks, and exposed through
        /// Fichier_charge.
        /// </summary>
        protected bool _Fichier_Charge;
        protected bool _Actif;

        /// <summary>
        /// Key and vector given to ClaCryptographie for every blacklist read.
        /// </summary>
        public const string CRYPTO_CLE = "CRYPTO_KEY_PLACEHOLDER";
        public const string CRYPTO_VECTEUR = "CRYPTO_IV_PLACEHOLDER";
        protected ClaLocalisation _oLocal = new ClaLocalisation("calrevo.kernel.renbetec");

        public claBlacklistRoot()
        {
            _Path_Fichier_Blacklist = "";
            _Fichier_Charge = false;
            _Actif = false;
        }

        public bool Fichier_charge
        {
            get
            {
                return _Fichier_Charge;
            }
        }

        /// <summary>
        /// The file name comes from the licence type number, so p_IL 3 reads VSLink3.dll in the
        /// executable's folder.
        /// </summary>
        protected void fr_Lire_Fichier_XML_Blacklist(byte p_IL)
        {
            ClaCryptographie oC = new ClaCryptographie(CRYPTO_CLE, CRYPTO_VECTEUR);
            XmlSerializer oXmlSerializer = new XmlSerializer(typeof(claXMLBlacklist));
            // The field is replaced before any check, so after a failed read it holds an empty
            // instance rather than null.
            _oXMLBlacklist = new claXMLBlacklist();

            string v_Fichier = string.Format("VSLink{0}.dll", p_IL.ToString());
            _Path_Fichier_Blacklist = System.IO.Path.GetDirectoryName(Application.ExecutablePath);
            _Path_Fichier_Blacklist = System.IO.Path.Combine(_Path_Fichier_Blacklist, v_Fichier);

            if (!File.Exists(_Path_Fichier_Blacklist))
            {
                throw new Exception("File not found");
            }

            FileStream fs_Read;
            try
            {
                fs_Read = new FileStream(_Path_Fichier_Blacklist, FileMode.Open, FileAccess.Read, FileShare.Read);
            }
            catch (Exception ex)
            {
                throw new Exception("Can not open the file : " + ex.Message);
            }

            MemoryStream ms = new MemoryStream();
            try
            {
                // DecrypteFlux takes its streams by reference, so they go through Stream locals
                // and are cast back afterwards.
                Stream oIn = (Stream)fs_Read;
                Stream oOut = (Stream)ms;
                oC.DecrypteFlux(ref oIn, ref oOut);
                fs_Read = (FileStream)oIn;
                ms = (MemoryStream)oOut;
            }
            catch (Exception ex)
            {
                // Each failure after the file opens closes both streams before throwing; on
                // success they are closed once deserialization ends.
                fs_Read.Close();
                ms.Close();
                throw new Exception("Can not decrypt the file : " + ex.Message);
            }

            try
            {
                _oXMLBlacklist = (claXMLBlacklist)oXmlSerializer.Deserialize(ms);
            }
            catch (Exception ex)
            {
                fs_Read.Close();
                ms.Close();
                throw new Exception("Can not deserialize the file : " + ex.Message);
            }

            fs_Read.Close();
            ms.Close();
        }
    }
}
