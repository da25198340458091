/*
 * Abstract base for a workstation key. Subclasses fill its fields by implementing Decomposer_CP,
 * and this class exposes them read-only; ClaCleActivation.Valider_CA reads CPC1 and CPC2 from it.
 * The validity flag and error code move together: Set_Error marks the key invalid, and f_RAZ_CP
 * clears both along with every decoded part.
 */
using System;
using System.Windows.Forms;

namespace CalreVo.Kernel
{
    public abstract class claClePosteRoot
    {
        #region Public Enums
        public enum eTypeClePoste
        {
            ClePosteV1 = 1,
            ClePosteV2 = 2,
            ServeurLN = 3,
        }
        #endregion


        #region Protected Members
        /// <summary>
        /// Not assigned in this class, so it stays 0, which has no named member, unless a subclass
        /// sets it.
        /// </summary>
        protected eTypeClePoste _Type_Cle;
        protected bool _Valide;
        protected ClaCryptographie _oCrypto;
        #endregion
        #region Constructor
        public claClePosteRoot()
        {
            // Each instance builds its own ClaCryptographie from fixed key and IV arguments.
            _oCrypto = new ClaCryptographie("<CRYPTO_KEY>", "<CRYPTO_IV>");
        }
        ~claClePosteRoot()
        {

        }

        /// <summary>
        /// Nothing in this class calls it; subclasses supply the parsing.
        /// </summary>
        public abstract bool Decomposer_CP(string p_CP_B32);

        #endregion
        #region Public Properties
        public eTypeClePoste Type_Cle
        {
            get
            {
                return _Type_Cle;
            }
        }

        public string CP
        {
            get
            {
                return _CP;
            }
        }

        public string CP_Clean
        {
            get
            {
                return _CP.Replace("-", "");
            }
        }

        public string CPC1
        {
            get
            {
                return _CPC1;
            }
        }

        public string CPC2
        {
            get
            {
                return _CPC2;
            }
        }

        public string CPB
        {
            get
            {
                return _CPB;
            }
        }
        public string CRC16
        {
            get
            {
                return _CRC16;
            }
        }

        public string SERIAL
        {
            get
            {
                return _SERIAL;
            }
        }

        public bool Valide
        {
            get
            {
                return _Valide;
            }
        }

        public string Code_Erreur
        {
            get
            {
                return _Code_Erreur;
            }
        }


        #endregion



        #region Public Methods
        public void Set_Error(string p_Code_Erreur)
        {
            _Valide = false;
            _Code_Erreur = p_Code_Erreur;
        }


        #endregion
        #region Protected Members
        protected string _CP = "";
        protected string _CPC1 = "";
        protected string _CPC2 = "";
        protected string _CPB = "";
        protected string _CRC16 = "";
        protected string _SERIAL = "";
        protected const string CLE_CRC16 = "7535";
        protected string _Code_Erreur = "";

        #endregion

        #region Private Methods
        /// <summary>
        /// Virtual so subclasses can clear their own fields too. It leaves _Type_Cle and _oCrypto
        /// as they are.
        /// </summary>
        protected virtual void f_RAZ_CP()
        {
            _CP = "";
            _CPC1 = "";
            _CPC2 = "";
            _CPB = "";
            _CRC16 = "";
            _SERIAL = "";
            _Valide = false;
            _Code_Erreur = "";
        }
        #endregion
    }
}
