/*
 * Decodes an activation code and checks it against the license settings and a workstation key.
 * Decomposer_CA removes dashes, checks for 37 base-32 characters, reads the product, version and
 * type characters, and unmasks the body with two XOR passes. It then checks a CRC-16 and splits
 * the hexadecimal body into fields. Valider_CA compares those fields with the LIC_* settings and
 * with the CPC1/CPC2 values of the claClePosteRoot held in ClePoste. Valider_Partie,
 * Accepter_CA_Licence and the Declarer methods then narrow or reset the outcome. Results live in
 * the Chargee, Valide, Acceptee and Perimee flags plus an error code, so the calls must follow
 * that order on one instance.
 */
using System;
using System.Windows.Forms;


namespace CalreVo.Kernel
{
    public class ClaCleActivation
    {
        /// <summary>
        /// Used twice: _Type_Cle is the kind the caller expects, and _CA_Type_Cle is the kind
        /// decoded from the type character. Valider_CA requires both to match.
        /// </summary>
        public enum eTypeCleActivation
        {
            Monoposte = 1,
            ServeurVLS = 2,
            ServeurLN = 3,
        }

        #region Protected Members
        /// <summary>
        /// Raw code exactly as passed to Decomposer_CA, dashes included. f_RAZ_CA resets it to "".
        /// </summary>
        protected string _CA;
        protected claClePosteRoot _oClePoste;
        protected ClaCleActivation.eTypeCleActivation _Type_Cle;
        /// <summary>
        /// The LIC_* fields hold the values the caller expects. Their CA_* counterparts below are
        /// decoded from the code, and Valider_CA compares each pair.
        /// </summary>
        protected byte _LIC_IL;
        protected byte _LIC_VL;
        /// <summary>
        /// Must be 40 hexadecimal characters (checked by f_Controle_Elements_Licence). It is XORed
        /// into the decoded body.
        /// </summary>
        protected string _LIC_CLV;
        /// <summary>
        /// Base year for the expiry date computed in f_Decomposer_DL: 2023 or 2009, chosen by
        /// f_Set_LIC_ADDL.
        /// </summary>
        protected int _LIC_ADDL;
        /// <summary>
        /// Holds the first 4 hex characters of CAB after a decode. Valider_Partie treats "0000" as
        /// meaning no CRCE.
        /// </summary>
        protected string _LIC_CRCE;
        protected byte _LIC_NC;
        /// <summary>
        /// f_Decomposer_TC overwrites this with 1, 2 or 3, replacing any value the caller set.
        /// </summary>
        protected byte _Partie;
        /// <summary>
        /// Also overwritten by f_Decomposer_TC. It decides whether CAB characters 10–11 are read as
        /// an expiry code or as CPC2, and whether Valider_CA tests expiry or CPC2.
        /// </summary>
        protected bool _Temporaire;
        protected int _NU;
        /// <summary>
        /// Set only for ServeurVLS, and true only when the decoded user indicator is 255.
        /// </summary>
        protected bool _Open;
        protected string _OPT;
        protected string _OPT_COPIE;
        /// <summary>
        /// Two base-32 characters for most keys, or one for ServeurLN, where the configuration
        /// character takes the other slot.
        /// </summary>
        protected string _ALEA;
        protected string _CAB;
        protected string _CRC16;
        protected string _DL;
        protected DateTime _DL_Date;
        protected string _TC;
        protected ClaCleActivation.eTypeCleActivation _CA_Type_Cle;
        protected byte _CA_IL;
        protected byte _CA_VL;
        protected byte _CA_NC;
        /// <summary>
        /// Set by the caller. Valider_CA rejects the code with E#0503 while it is true.
        /// </summary>
        protected bool _BL;
        protected string _Description;
        protected bool _Chargee;
        protected bool _Valide;
        protected bool _Acceptee;
        protected bool _Perimee;
        protected string _CPC1 = "";
        protected string _CPC2 = "";
        protected string _Code_Erreur = "";
        protected string _Message_Erreur = "";
        protected string _Texte_Statut = "";
        #endregion

        #region Constructor
        /// <summary>
        /// With no ClePoste and an empty LIC_CLV, Decomposer_CA fails with E#0312 until ClePoste
        /// and LIC_CLV are set. The expiry base year defaults to 2009.
        /// </summary>
        public ClaCleActivation()
        {
            _oClePoste = null;
            _Type_Cle = ClaCleActivation.eTypeCleActivation.Monoposte;
            _LIC_IL = 0;
            _LIC_VL = 0;
            _LIC_CLV = "";
            _LIC_CRCE = "";
            _LIC_NC = 0;
            _Partie = 0;
            _Temporaire = false;
            _NU = 0;
            _Open = false;
            _OPT = "";
            _OPT_COPIE = "";
            f_Set_LIC_ADDL(false);
             
            f_RAZ_CA();
        }

        /// <summary>
        /// The ref parameter is only read; the instance keeps the object it refers to at
        /// construction. p_DL2023 picks base year 2023 instead of 2009.
        /// </summary>
        public ClaCleActivation(ref claClePosteRoot p_oClePoste,
                                ClaCleActivation.eTypeCleActivation p_TypeCle,
                                byte p_IL,
                                byte p_VL,
                                string p_CLV,
                                bool p_DL2023)
        {
            _oClePoste = p_oClePoste;
            _Type_Cle = p_TypeCle;
            _LIC_IL = p_IL;
            _LIC_VL = p_VL;
            _LIC_CLV = p_CLV;
            _LIC_CRCE = "";
            _LIC_NC = 0;
            _Partie = 0;
            _Temporaire = false;
            _NU = 0;
            _Open = false;
            _OPT = "";
            _OPT_COPIE = "";

            f_Set_LIC_ADDL(p_DL2023);
            f_RAZ_CA();

        }
        #endregion


        #region Public Properties
        public claClePosteRoot ClePoste
        {
            get
            {
                return _oClePoste;
            }
            set
            {
                _oClePoste = value;
            }
        }

        public byte LIC_IL
        {
            get
            {
                return _LIC_IL;
            }
            set
            {
                _LIC_IL = value;
            }
        }

        public byte LIC_VL
        {
            get
            {
                return _LIC_VL;
            }
            set
            {
                _LIC_VL = value;
            }
        }

        public string LIC_CLV
        {
            get
            {
                return _LIC_CLV;
            }
            set
            {
                _LIC_CLV = value;
            }
        }


        public string LIC_CRCE
        {
            get
            {
                return _LIC_CRCE;
            }
            set
            {
                _LIC_CRCE = value;
            }
        }

        public byte LIC_NC
        {
            get
            {
                return _LIC_NC;
            }
            set
            {
                _LIC_NC = value;
            }
        }

        public ClaCleActivation.eTypeCleActivation CA_NC
        {
            get
            {
                return (ClaCleActivation.eTypeCleActivation)_CA_NC;
            }
        }

        public bool BL
        {
            get
            {
                return _BL;
            }
            set
            {
                _BL = value;
            }
        }

        public ClaCleActivation.eTypeCleActivation Type_Cle
        {
            get
            {
                return _Type_Cle;
            }
            set
            {
                _Type_Cle = value;
            }
        }

        public ClaCleActivation.eTypeCleActivation CA_Type_Cle
        {
            get
            {
                return _CA_Type_Cle;
            }
        }

        public string CA
        {
            get 
            { 
                return _CA; 
            }
        }

        /// <summary>
        /// _CA is "" after construction and after f_RAZ_CA, so this returns "" before any decode.
        /// </summary>
        public string CA_Clean
        {
            get
            {
                return _CA.Replace("-", "");
            }
        }

        public string CAB
        {
            get
            {
                return _CAB;
            }
        }

        public string ALEA
        {
            get
            {
                return _ALEA;
            }
        }


        public int NU
        {
            get
            {
                return _NU;
            }
            set
            {
                _NU = value;
            }
        }

        public string OPT
        {
            get
            {
                return _OPT;
            }
            set
            {
                _OPT = value;
            }
        }

        public string OPT_COPIE
        {
            get
            {
                return _OPT_COPIE;
            }
            set
            {
                _OPT_COPIE = value;
            }
        }

        public string CRC16
        {
            get
            {
                return _CRC16;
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

        public string DL
        {
            get
            {
                return _DL;
            }
        }

        public DateTime DL_Date
        {
            get
            {
                return _DL_Date;
            }
        }

        public string TC
        {
            get
            {
                return _TC;
            }
        }

        public bool Temporaire
        {
            get
            {
                return _Temporaire;
            }
            set
            {
                _Temporaire = value;
            }
        }

        public bool Open
        {
            get
            {
                return _Open;
            }
            set
            {
                _Open = value;
            }
        }

        public byte Partie
        {
            get
            {
                return _Partie;
            }
            set
            {
                _Partie = value;
            }
        }

        public string Description
        {
            get
            {
                return _Description;
            }
            set
            {
                _Description = value;
            }
        }

        public bool Chargee
        {
            get
            {
                return _Chargee;
            }
        }

        public bool Valide
        {
            get
            {
                return _Valide;
            }
        }

        public bool Acceptee
        {
            get
            {
                return _Acceptee;
            }
        }

        public bool Perimee
        {
            get
            {
                return _Perimee;
            }
        }

        public string Texte_Statut
        {
            get
            {
                return _Texte_Statut;
            }
            set
            {
                _Texte_Statut = value;
            }
        }

        /// <summary>
        /// Assigning any value here, even "", also clears Valide.
        /// </summary>
        public string Code_Erreur
        {
            get
            {
                return _Code_Erreur;
            }
            set
            {
                _Code_Erreur = value;
                _Valide = false;
            }
        }

        public string Message_Erreur
        {
            get
            {
                return _Message_Erreur;
            }
            set
            {
                _Message_Erreur = value;
            }
        }
        #endregion



        #region Static Methods
        /// <summary>
        /// Keeps the first character alone and passes the rest to StringTools.Grouper with group
        /// size 4 and separator "-". Strings shorter than 2 are returned unchanged, and a null
        /// argument throws on Length.
        /// </summary>
        public static string Grouper_CA(string p_chaine_CA)
        {
            if (p_chaine_CA.Length < 2)
            {
                return p_chaine_CA;
            }

            return p_chaine_CA.Substring(0, 1) + "-" + StringTools.Grouper(p_chaine_CA.Substring(1), 4, "-");
        }
        #endregion

        #region Public Methods

        public bool Decomposer_CA(string p_CA)
        {
            string chaine;
            string chaineintermediaire;
            string masque;

            string chainebase32;
            string cle;
            string masqueassemble;

            // Clears results of any earlier decode first, so a failure leaves Chargee false and
            // only the new error code.
            f_RAZ_CA();
            _CA = p_CA;

            // Checks ClePoste and LIC_CLV before touching the code, reporting E#0312 or E#0313.
            if (!f_Controle_Elements_Licence())
            {
                return false;
            }

            chaine = p_CA.Trim().Replace("-", "");
            if (chaine.Length != 37)
            {
                _Code_Erreur = "E#0306";
                return false;
            }

            if (!NumerationTools.IsBase32String(chaine))
            {
                _Code_Erreur = "E#0307";
                return false;
            }


            // The first three characters are IL, VL and the type character. For example, a code
            // starting "12A" gives IL = value of '1', VL = value of '2' and TC = "A".
            chaineintermediaire = chaine.Substring(0, 3);
            _CA_IL = (byte)NumerationTools.Convert_Base32_To_Integer(chaineintermediaire.Substring(0, 1));

            chaineintermediaire = chaineintermediaire.Substring(1);
            _CA_VL = (byte)NumerationTools.Convert_Base32_To_Integer(chaineintermediaire.Substring(0, 1));

            _TC = chaineintermediaire.Substring(1);

            chaine = chaine.Substring(3);

            // Must run before f_Decomposer_CAB, because it sets _Temporaire, which that method
            // uses to choose between DL and CPC2.
            f_Decomposer_TC();

            // Rebuilt from p_CA because chaine has already lost its first three characters. The
            // header enters the CRC input, so changing it breaks the CRC check.
            masque = NumerationTools.Convert_Base32x3_To_Hexa4(p_CA.Trim().Replace("-", "").Substring(0, 3));

            // Branches on the caller's _Type_Cle, not the decoded _CA_Type_Cle, so the layout
            // follows what the caller expects. A mismatch is only reported later by Valider_CA as
            // E#0304.
            if (_Type_Cle == eTypeCleActivation.ServeurLN)
            {
                // ServeurLN layout: the 4th character is the configuration number (also read by
                // Extraire_Numero_Configuration) and the 5th is the random part. Both are combined
                // into the XOR key.
                chaineintermediaire = chaine.Substring(0, 1);
                _CA_NC = (byte)NumerationTools.Convert_Base32_To_Integer(chaineintermediaire);
                _ALEA = chaine.Substring(1, 1);
                cle = NumerationTools.Convert_Base32x2_To_Hexa3(_ALEA + chaineintermediaire);
                chaine = chaine.Substring(2);
            }
            else
            {
                // Other layouts use the two random characters directly as the XOR key. Both
                // branches remove two characters, leaving the same body length.
                _CA_NC = 0;
                _ALEA = chaine.Substring(0, 2);
                cle = _ALEA;
                chaine = chaine.Substring(2);
            }


            chainebase32 = chaine;
            chaine = NumerationTools.Convert_Base32_To_Hexa(chaine);
            chaine = NumerationTools.XorHexa(chaine, cle);
            chaine = NumerationTools.XorHexa(chaine, _LIC_CLV);


            // The first 36 hex characters form the body CAB; whatever follows is the transmitted
            // CRC16.
            _CAB = chaine.Substring(0, 36);
            _CRC16 = chaine.Substring(36);

            // The CRC covers header, XOR key and decoded body together, so a change in any of them
            // gives E#0309.
            masqueassemble = masque + cle + _CAB;

            if (_CRC16 != NumerationTools.Calculer_CRC_16(masqueassemble) )
            {
                _Code_Erreur = "E#0309";
                return false;
            }

            if (!f_Decomposer_CAB())
            {
                return false;
            }
            // Chargee is set only after every step succeeds, and Valider_CA does nothing without
            // it.
            _Chargee = true;
            return true;


        }

        /// <summary>
        /// Checks run in a fixed order and stop at the first failure with its own code. Valide is
        /// set only when every check passes.
        /// </summary>
        public bool Valider_CA()
        {
            // Returns false without setting an error code when no successful decode preceded it.
            if (!_Chargee)
            {
                return false;
            }

            if (_Type_Cle != _CA_Type_Cle)
            {
                _Code_Erreur = "E#0304";
                return false;
            }


            // _CPC1 was taken from CAB characters 4–7 and must equal the workstation key's CPC1.
            if (_oClePoste.CPC1 != _CPC1)
            {
                _Code_Erreur = "E#0301"; 
                return false;
            }
            if (_LIC_IL != _CA_IL)
            {
                _Valide = false;
                _Code_Erreur = "E#0314";
                return false;
            }
            if (_LIC_VL != _CA_VL)
            {
                _Valide = false;
                _Code_Erreur = "E#0315";
                return false;
            }

            if (_LIC_NC != _CA_NC)
            {
                _Valide = false;
                _Code_Erreur = "E#0319";
                return false;
            }

            if (_BL)
            {
                _Valide = false;
                _Code_Erreur = "E#0503";
                return false;
            }


            // Temporary keys test expiry instead of CPC2. DL_Date is the last valid day, so the
            // key still passes on that day and fails from the next day on, with Perimee set and
            // Valide left false.
            if (_Temporaire == true)
            {
                if (DateTime.Today > _DL_Date)
                {
                    _Perimee = true;
                    _Code_Erreur = "E#0303";
                    return false;
                }
            }
            else if (_oClePoste.CPC2 != _CPC2)
            {
                _Code_Erreur = "E#0302";
                return false;
            }

            _Valide = true;
            return true;
        }

        /// <summary>
        /// Perimee is set only by the expiry test, which is the last check in Valider_CA. So a key
        /// marked Perimee has passed every earlier check, and this accepts it by clearing the error
        /// and setting Valide.
        /// </summary>
        internal void Valider_Cle_Perimee()
        {
            if (_Perimee)
            {
                _Code_Erreur = ""; 
                _Valide = true;
            }
        }

        /// <summary>
        /// Requires an earlier successful validation. For example, a key whose TC gave part 2 fails
        /// with E#0310 when p_Partie is 1.
        /// </summary>
        public bool Valider_Partie(byte p_Partie, bool p_AvecCRCE)
        {
            if (!_Valide)
            {
                return false;
            }

            if (_Partie != p_Partie)
            {
                _Valide = false;
                _Code_Erreur = "E#0310";
                return false;
            }

            // With p_AvecCRCE true, LIC_CRCE must differ from "0000" (else E#0316). With it false,
            // it must be exactly "0000" (else E#0317).
            if (p_AvecCRCE)
            {
                if (_LIC_CRCE == "0000")
                {
                    _Valide = false;
                     
                    _Code_Erreur = "E#0316";
                    return false;
                }
            }
            else
            {
                if (_LIC_CRCE != "0000")
                {
                    _Valide = false;
                    _Code_Erreur = "E#0317";
                    return false;
                }
            }

            return true;
        }


        /// <summary>
        /// Delegates to a ClaTemporaire built on this instance. Only on failure does it change
        /// state, clearing Valide and copying that object's error code.
        /// </summary>
        public bool Valider_Temporaire()
        {
            ClaTemporaire oTemporaire;
            oTemporaire = new ClaTemporaire(this);
            if (!oTemporaire.Autoriser_Cle_Temporaire())
            {
                _Valide = false;
                _Code_Erreur = oTemporaire.Code_Erreur;
                return false;
            }
            return true;
        }



        /// <summary>
        /// The Declarer methods let callers reject a code for reasons found outside this class.
        /// After any of them, Accepter_CA_Licence no longer sets Acceptee.
        /// </summary>
        public void Declarer_CA_Doublon()
        {
            _Valide = false;
            _Code_Erreur = "E#0311";
        }

        public void Declarer_CA_Doublon_Licence()
        {
            _Valide = false;
            _Code_Erreur = "E#0318";
        }

        /// <summary>
        /// Uses the same code, E#0503, that Valider_CA gives when BL is set.
        /// </summary>
        public void Declarer_CA_Desactivee()
        {
            _Valide = false;
            _Code_Erreur = "E#0503";
        }

        /// <summary>
        /// Acceptee is never cleared here. Only f_RAZ_CA, at the next decode, resets it.
        /// </summary>
        public void Accepter_CA_Licence()
        {
            if (!_Valide)
            {
                return;
            }

            _Acceptee = true;
        }

        /// <summary>
        /// Unlike Valider_Temporaire, a failure here copies the error code into the field directly
        /// and leaves Valide unchanged.
        /// </summary>
        public bool Amorcer_CA_Temporaire()
        {
            ClaTemporaire oTemporaire;
            oTemporaire = new ClaTemporaire(this);
            if (!oTemporaire.Amorcer_DDUT())
            {
                _Code_Erreur = oTemporaire.Code_Erreur;
                return false;
            }

            return true;
        }


        public void Nettoyer_DDUT()
        {
            ClaTemporaire oTemporaire;
            oTemporaire = new ClaTemporaire(this);
            oTemporaire.Nettoyer_DDUT();
        }

        /// <summary>
        /// Any version year from 2023 onward selects base year 2023; earlier years select 2009.
        /// </summary>
        public void Set_LIC_ADDL(DateTime p_Date_Version)
        {
            f_Set_LIC_ADDL(p_Date_Version.Year >= 2023);
        }


        private void f_Set_LIC_ADDL(bool p_LIC_DL2023 )
        {
            if (p_LIC_DL2023)
                _LIC_ADDL = 2023;
            else
                _LIC_ADDL = 2009;

        }
        #endregion


        #region WholeCA_Tools
        /// <summary>
        /// Static, so it needs no license key material. It applies the same length and alphabet
        /// checks as Decomposer_CA. Outputs are zeroed first, so they are 0 whenever false is
        /// returned.
        /// </summary>
        public static bool Extraire_Produit(string p_CA, ref byte p_IL, ref byte p_VL)
        {
            p_IL = 0;
            p_VL = 0;

            string chaine = p_CA.Trim().Replace("-", "");
            if (chaine.Length != 37)
            {
                return false;
            }

            if (!NumerationTools.IsBase32String(chaine))
            {
                return false;
            }
            p_IL = (byte)NumerationTools.Convert_Base32_To_Integer(chaine.Substring(0, 1));

            p_VL = (byte)NumerationTools.Convert_Base32_To_Integer(chaine.Substring(1, 1));

            return true;
           
        }



        /// <summary>
        /// Index 3 is the configuration character only in the ServeurLN layout; in the other layout
        /// it is the first random character.
        /// </summary>
        public static bool Extraire_Numero_Configuration(string p_CA, ref int p_NC)
        {
            p_NC = 0;
            string chaine = p_CA.Trim().Replace("-", "");
            if (chaine.Length != 37)
            {
                return false;
            }

            if (!NumerationTools.IsBase32String(chaine))
            {
                return false;
            }
            p_NC =  NumerationTools.Convert_Base32_To_Integer(chaine.Substring(3, 1));
            return true;
        }

        #endregion WholeCA_Tools

        #region Private Methods
        /// <summary>
        /// Resets decode results and status flags but not the LIC_* settings, Type_Cle, Partie,
        /// Temporaire, NU, Open, OPT or OPT_COPIE. Those are overwritten only when a decode reaches
        /// the step that sets them.
        /// </summary>
        protected void f_RAZ_CA()
        {
            _CA = "";
            _CAB = "";
            _ALEA = "";
            _CRC16 = "";
            _CPC1 = "";
            _CPC2 = "";
            _DL = "";
            _DL_Date = DateTime.MinValue;
            _TC = "";
            _CA_Type_Cle = eTypeCleActivation.Monoposte;
            _CA_IL = 0;
            _CA_VL = 0;
            _CA_NC = 0;
            _BL = false;
            _Description = "";
            _Code_Erreur = "";
            _Message_Erreur = "";
            _Texte_Statut = "";


            _Chargee = false;
            _Valide = false;
            _Acceptee = false;
            _Perimee = false;
        }

        /// <summary>
        /// Preconditions for decoding: a ClePoste must be present (else E#0312), and LIC_CLV must
        /// be 40 hexadecimal characters (else E#0313).
        /// </summary>
        protected bool f_Controle_Elements_Licence()
        {
            if (_oClePoste == null)
            {
                _Code_Erreur = "E#0312";
                return false;
            }

            if (_LIC_CLV.Length != 40 || !NumerationTools.IsHexaString(_LIC_CLV))
            {
                _Code_Erreur = "E#0313";
                return false;
            }
            return true;
        }

        /// <summary>
        /// CAB layout by hex position: 0–3 CRCE, 4–7 CPC1, 8–9 user indicator, 10–11 expiry code or
        /// CPC2, and 12 onward the 24 option characters.
        /// </summary>
        private bool f_Decomposer_CAB()
        {
            _LIC_CRCE = _CAB.Substring(0, 4);
            _CPC1 = _CAB.Substring(4, 4);
            f_Decomposer_NU();

            if (_Temporaire)
            {
                _DL = _CAB.Substring(10, 2);
                f_Decomposer_DL();
            }
            else
            {
                _CPC2 = _CAB.Substring(10, 2);
            }

            _OPT = _CAB.Substring(12);

            if (_OPT.Length != 24)
            {
                _Code_Erreur = "E#0305";
                return false;
            }

            // Both OPT and OPT_COPIE start from the same decoded options; the properties let
            // callers change either one afterwards.
            _OPT_COPIE = _OPT;

            return true;
        }





        /// <summary>
        /// Three independent switches set type, temporary flag and part, starting from Monoposte,
        /// not temporary, part 1. For example, "W" gives ServeurLN, temporary, part 3; "4" gives
        /// ServeurVLS, temporary, part 1; an unlisted character keeps the defaults.
        /// </summary>
        private void f_Decomposer_TC()
        {
            _CA_Type_Cle = eTypeCleActivation.Monoposte;
            _Temporaire = false;
            _Partie = 1;
            switch (_TC ?? "")
            {
                case "A":
                case "B":
                case "C":
                case "T":
                case "V":
                case "W":
                    _CA_Type_Cle = eTypeCleActivation.ServeurLN;
                    break;

                case "2":
                case "4":
                    _CA_Type_Cle = eTypeCleActivation.ServeurVLS;
                    break;

            }


            switch (_TC ?? "")
            {
                case "3":
                case "4":
                case "7":
                case "8":
                case "T":
                case "V":
                case "W":
                    _Temporaire = true;
                    break;

            }

            switch (_TC ?? "")
            {
                case "5":
                case "7":
                case "B":
                case "V":
                    _Partie = 2;
                    break;

                case "6":
                case "8":
                case "C":
                case "W":
                    _Partie = 3;
                    break;

            }
        }

        /// <summary>
        /// Reads the two hex characters at CAB 8–9 (0–255) and branches on the caller's _Type_Cle.
        /// ServeurVLS keeps the raw value. Other types keep values up to 100 and map higher ones in
        /// steps of 10: 101 gives 110, 150 gives 600, 255 gives 1650. _Open is left untouched
        /// outside the ServeurVLS branch.
        /// </summary>
        private void f_Decomposer_NU()
        {
            int indicateur;
            indicateur = NumerationTools.Convert_Hexa_To_Integer(_CAB.Substring(8, 2));
            if (_Type_Cle == ClaCleActivation.eTypeCleActivation.ServeurVLS)
            {
                _NU = indicateur;
                _Open = (_NU == 255);
            }
            else
            {

                if (indicateur <= 100)
                {
                    _NU = indicateur;
                }
                else
                {
                    _NU = (indicateur - 100) * 10 + 100;
                }
            }

        }


        /// <summary>
        /// d counts months from January of the base year Y, and the result is the last day of month
        /// d. For example, d = 1 gives 31 January of Y, d = 0 gives 31 December of Y − 1, and d =
        /// 14 gives the last day of February of Y + 1.
        /// </summary>
        private void f_Decomposer_DL()
		{
			int d;
            DateTime dd;

            d = NumerationTools.Convert_Hexa_To_Integer(_DL);
			dd = new DateTime(_LIC_ADDL, 1, 1);
			_DL_Date = dd.AddMonths(d).AddDays(-1);
		}
        #endregion
    }
}
