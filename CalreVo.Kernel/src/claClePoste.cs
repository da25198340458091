/*
 * Builds, stores and checks a key tied to one machine. Generer_CP reads hardware and Windows
 * identifiers and interleaves a 13-character random string with the first 8 characters of the disk
 * serial to make a 21-hex-digit body. It then appends a xored CRC-16 and renders the result as 20
 * Base32 characters grouped with dashes. The key and the identifiers it was built from are kept in
 * an XML file whose two sections are encrypted with the inherited _oCrypto TDES value.
 * Lire_Fichier_CP_Local either decodes that file and compares its stored identifiers with the
 * current machine, or, when the file is absent, generates and writes a new key. Recalculer_CP
 * pushes the current key into a history list before regenerating, and that list is saved with the
 * new key.
 */
using System;
using System.IO;
using System.Collections;
using System.Windows.Forms;

using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace CalreVo.Kernel;

public class claClePoste : claClePosteRoot
{
    #region "Champs"

    private short _XML_Version;

    private string _ALEA13 = "";

    private string _XML_DomainName = "";
    private string _XML_MachineName = "";
    private string _XML_WindowsProductId = "";
    /// <summary>
    /// Serial as read from the machine or from the file; the serial decoded out of the key itself
    /// lands in the base field _SERIAL, and the version 1 check compares the two.
    /// </summary>
    private string _XML_SERIAL = "";
    private string _XML_MotherBoardId = "";

    private DateTime _XML_Date_Generation = DateTime.MinValue;

    // Versionné 2
    private string _XML_DomainName_2 = "";
    private string _XML_MachineName_2 = "";
    private string _XML_CPUId = "";

    /// <summary>
    /// Holds one Dictionary&lt;string, string&gt; per archived key from f_Historiser_CP, or
    /// whatever GetDataInSection returns when a file is read; it is written back as the history
    /// section.
    /// </summary>
    private ArrayList _Table_Xml_Historique;

    private const string FILENAME_XML_CLE_POSTE = "zaltator.local-key.xml";
    /// <summary>
    /// Every saved file gets this version, and a file read back with this value is checked by
    /// f_Controle_Fichier_XML_version_2 instead of the version 1 rules.
    /// </summary>
    private const short VERSION_XML_ACTUELLE = 2;

    // Sections du fichier XML
    private const string SECTION_CP = "localkey-encrypted";
    private const string SECTION_HISTORIQUE = "historique-encrypted";

    // Clés dans section CP
    private const string KEY_VERSION = "version";
    private const string KEY_CP = "localkey";
    private const string KEY_DOMAIN_NAME = "domain-name";
    private const string KEY_MACHINE_NAME = "machine-name";
    private const string KEY_WINDOWS_PRODUCT_ID = "windows-productid";
    private const string KEY_MACHINE_SERIAL_DD = "machine-serialdd";
    private const string KEY_MACHINE_MOTHERBOARD_ID = "machine-motherboardid";
    private const string KEY_DOMAIN_NAME_2 = "domain-name-2";
    private const string KEY_MACHINE_NAME_2 = "machine-name-2";
    private const string KEY_MACHINE_CPU_ID = "machine-cpuid";
    private const string KEY_DATE_GENERATION = "date-generation";

    // Clés dans section historique
    private const string KEY_ERROR_CODE = "errorcode";

    string _XmlPathClePoste;

    /// <summary>
    /// Stays false until Verifier_Droits_Ecriture_Fichier_CP runs, so generated keys are written to
    /// disk only after that check succeeds.
    /// </summary>
    protected bool _Ecriture_Fichier_CP_Possible;

    claXmlIniManager _oXmlCP;
    #endregion

    #region "Constructeurs / Destructeur"
    public claClePoste() : base()
    {
        // Le constructeur instancie l'objet de cle
        _Type_Cle = eTypeClePoste.ClePosteV2;

        // On determine le path de la cle locale
        _oXmlCP = new claXmlIniManager();
        
        // Only this fixed path is ever written and tested for write access; Lire_Fichier_CP reads
        // other paths but never saves to them.
        _XmlPathClePoste = Path.Combine(claXmlIniManager.Get_CommonAppData_Company_Path(), FILENAME_XML_CLE_POSTE);

        _Ecriture_Fichier_CP_Possible = false;

        // C'est surtout ici le reset cle locale
        f_RAZ_CP();
        f_RAZ_Historique();
    }

    /// <summary>
    /// Runs the parameterless constructor first, so the path, manager and empty history exist
    /// before the given key text is decoded; the result of Decomposer_CP is not kept, so callers
    /// read validity afterwards.
    /// </summary>
    public claClePoste(string p_CP) : this()
    {
        // Le constructeur instancie l'objet de cle
        Decomposer_CP(p_CP);
    }

    ~claClePoste()
    {
    }

    public string ALEA13
    {
        get
        {
            return _ALEA13;
        }
    }

    public string DomainName
    {
        get
        {
            return _XML_DomainName;
        }
    }

    public string DomainName_2
    {
        get
        {
            return _XML_DomainName_2;
        }
    }

    public string MachineName
    {
        get
        {
            return _XML_MachineName;
        }
    }

    public string MachineName_2
    {
        get
        {
            return _XML_MachineName_2;
        }
    }

    public string WindowsProductId
    {
        get
        {
            return _XML_WindowsProductId;
        }
    }

    public string CPUId
    {
        get
        {
            return _XML_CPUId;
        }
    }

    public string MotherBoardId
    {
        get
        {
            return _XML_MotherBoardId;
        }
    }

    public DateTime Date_Generation
    {
        get
        {
            return _XML_Date_Generation;
        }
    }

    public short Version
    {
        get
        {
            return _XML_Version;
        }
    }

    /// <summary>
    /// Returns the live list rather than a copy, so entries a caller adds or removes are what
    /// f_Ecrire_Fichier_XML will save.
    /// </summary>
    public ArrayList Historique
    {
        get
        {
            return _Table_Xml_Historique;
        }
    }

    public bool Ecriture_Fichier_CP_possible
    {
        get
        {
            return _Ecriture_Fichier_CP_Possible;
        }
    }

    #endregion

    #region "Methodes"

    /// <summary>
    /// A file that exists but fails decoding or the machine check leaves _Valide unset without
    /// regenerating; only a missing file leads to a new key, and that key counts as valid only once
    /// it has been written.
    /// </summary>
    public void Lire_Fichier_CP_Local()
    {
        if (f_Lire_Fichier_XML(_XmlPathClePoste))
        {
            if (f_Decomposer_CP_B32())
                _Valide = f_Controle_Fichier_XML();
        }
        else if (Generer_CP())
        {
            Verifier_Droits_Ecriture_Fichier_CP();
            if (_Ecriture_Fichier_CP_Possible)
            {
                f_Ecrire_Fichier_XML();
                _Valide = true;
            }
        }
    }

    /// <summary>
    /// Checks only the key's format and CRC; unlike Lire_Fichier_CP_Local it does not compare the
    /// stored identifiers with the current machine.
    /// </summary>
    public void Lire_Fichier_CP(string p_Path)
    {
        if (f_Lire_Fichier_XML(p_Path))
            _Valide = f_Decomposer_CP_B32();
    }

    /// <summary>
    /// The history entry must be taken before Generer_CP, because Generer_CP resets every field
    /// that f_Historiser_CP copies.
    /// </summary>
    public void Recalculer_CP()
    {
        // On copie la Cle dans l'histo
        f_Historiser_CP();

        // On doit recalculer la cle locale
        if (Generer_CP())
        {
            Verifier_Droits_Ecriture_Fichier_CP();
            if (_Ecriture_Fichier_CP_Possible)
            {
                f_Ecrire_Fichier_XML();
                _Valide = true;
            }
        }
    }

    /// <summary>
    /// Returns false with E#0101 when the Base32 text is not 20 characters long; in that case _CP
    /// keeps the value left by the reset.
    /// </summary>
    public bool Generer_CP()
    {
        string TabStr;
        string strCPBCRC16;

        f_RAZ_CP();

        // lecture ids
        var machine = new claMachineInfo2(true);

        _XML_Date_Generation = DateTime.Now;
        _XML_DomainName = machine.DomainName;
        _XML_MachineName = machine.MachineName;
        _XML_WindowsProductId = machine.WindowsProductId;
        _XML_SERIAL = machine.SerialDD;
        _XML_MotherBoardId = machine.MotherBoardId;
        _XML_CPUId = machine.CPUId;

        // Pas de second... pas dans cette rev, on reste sur premiere sauvegarde
        _XML_DomainName_2 = "";
        _XML_MachineName_2 = "";

        // Must yield at least 13 characters, since f_Composer_CPB reads indexes 0 through 12.
        _ALEA13 = NumerationTools.Generer_Chaine_Hexa_Aleatoire_Guid(13);
        // The serial needs at least 8 characters for f_Composer_CPB; any characters past the
        // eighth are dropped from the key.
        _SERIAL = machine.SerialDD;

        // On determine le crc 16
        f_Composer_CPB();

        f_Extraire_CPC();

        // The CRC covers only the 21-digit body; it is xored with CLE_CRC16 before being appended,
        // and f_Decomposer_CP_B32 repeats the same two steps to verify it.
        _CRC16 = NumerationTools.Calculer_CRC_16(_CPB);

        // On cree la cle a partir du CRC 16
        strCPBCRC16 = NumerationTools.XorHexa(_CRC16, CLE_CRC16);

        // On calcule la valeur de retour a partir de la concatenation du CPB et CRC 16
        TabStr = NumerationTools.Convert_Hexa_To_Base32(_CPB + strCPBCRC16);

        // Controle de la cle generee
        if (TabStr.Length != 20)
        {
            _Code_Erreur = "E#0101";
            return false;
        }

        // Et on grp tout ca par 4
        _CP = StringTools.Grouper(TabStr, 4, "-");

        // With 20 characters, groups of 4 give five blocks separated by four dashes, which
        // f_Decomposer_CP_B32 strips again.
        return true;
    }
    #endregion

    #region "Fonctions protege"
    /// <summary>
    /// Sets _Valide only when format and CRC succeed; a failure leaves the reason in _Code_Erreur.
    /// </summary>
    public override bool Decomposer_CP(string p_CP_B32)
    {
        f_RAZ_CP();

        _CP = p_CP_B32;
        if (f_Decomposer_CP_B32())
        {
            _Valide = true;
            return true;
        }

        return false;
    }

    /// <summary>
    /// Hides the base method with new, so calls made from inside this class also clear the fields
    /// specific to this key type.
    /// </summary>
    protected new void f_RAZ_CP()
    {
        base.f_RAZ_CP();

        _ALEA13 = "";

        _XML_Version = 0;
        _XML_DomainName = "";
        _XML_MachineName = "";
        _XML_WindowsProductId = "";
        _XML_SERIAL = "";
        _XML_MotherBoardId = "";
        _XML_CPUId = "";

        _XML_Date_Generation = DateTime.MinValue;

        _XML_DomainName_2 = "";
        _XML_MachineName_2 = "";
    }

    private void f_RAZ_Historique()
    {
        _Table_Xml_Historique = new ArrayList();
    }

    /// <summary>
    /// 20 Base32 characters carry 100 bits, which is 25 hex digits: the first 21 are the body and
    /// the remaining 4 must equal the xored CRC of that body.
    /// </summary>
    private bool f_Decomposer_CP_B32()
    {
        string CleLocaleSansTirets;
        string CleLocaleB32;
        string CleLocaleNBCRC16;

        // Trim runs after dash removal, so "ABCD-EFGH-IJKL-MNOP-QRST" becomes the 20-character
        // string checked below.
        CleLocaleSansTirets = _CP.Replace("-", "").Trim();

        // On controle longueur cle locale
        if (CleLocaleSansTirets.Length != 20)
        {
            _Code_Erreur = "E#0102";
            return false;
        }

        // On controle isBase32String cle locale
        if (!NumerationTools.IsBase32String(CleLocaleSansTirets))
        {
            _Code_Erreur = "E#0103";
            return false;
        }

        CleLocaleB32 = NumerationTools.Convert_Base32_To_Hexa(CleLocaleSansTirets);

        _CPB = CleLocaleB32.Substring(0, 21);

        CleLocaleNBCRC16 = CleLocaleB32.Substring(21);

        // Controle du CRC 16
        _CRC16 = NumerationTools.Calculer_CRC_16(_CPB);

        // The ?? "" guards make a null on either side compare as an empty string instead of
        // throwing.
        if ((NumerationTools.XorHexa(_CRC16, CLE_CRC16) ?? "") != (CleLocaleNBCRC16 ?? ""))
        {
            _Code_Erreur = "E#0104";
            return false;
        }

        // The serial and random parts have to be separated before f_Extraire_CPC, which reads from
        // _ALEA13.
        f_Decomposer_CPB();
        f_Extraire_CPC();

        return true;
    }

    /// <summary>
    /// Interleaves the parts in pairs: random 0-2, serial 0-1, random 3-4, serial 2-3, random 5-6,
    /// serial 4-5, random 7-8, serial 6-7, then random 9-12. f_Decomposer_CPB reverses exactly this
    /// layout.
    /// </summary>
    private void f_Composer_CPB()
    {
        char[] Tab = new char[21];

        Tab[0] = _ALEA13[0];
        Tab[1] = _ALEA13[1];
        Tab[2] = _ALEA13[2];
        Tab[3] = _SERIAL[0];
        Tab[4] = _SERIAL[1];
        Tab[5] = _ALEA13[3];
        Tab[6] = _ALEA13[4];
        Tab[7] = _SERIAL[2];
        Tab[8] = _SERIAL[3];
        Tab[9] = _ALEA13[5];
        Tab[10] = _ALEA13[6];
        Tab[11] = _SERIAL[4];
        Tab[12] = _SERIAL[5];
        Tab[13] = _ALEA13[7];
        Tab[14] = _ALEA13[8];
        Tab[15] = _SERIAL[6];
        Tab[16] = _SERIAL[7];
        Tab[17] = _ALEA13[9];
        Tab[18] = _ALEA13[10];
        Tab[19] = _ALEA13[11];
        Tab[20] = _ALEA13[12];

        // On reconstitue la cle en base 32
        _CPB = "" + new string(Tab);
    }

    private void f_Decomposer_CPB()
    {
        char[] TabSER = new char[8];
        char[] TabALEA = new char[13];

        TabALEA[0] = _CPB[0];
        TabALEA[1] = _CPB[1];
        TabALEA[2] = _CPB[2];

        TabSER[0] = _CPB[3];
        TabSER[1] = _CPB[4];

        TabALEA[3] = _CPB[5];
        TabALEA[4] = _CPB[6];

        TabSER[2] = _CPB[7];
        TabSER[3] = _CPB[8];

        TabALEA[5] = _CPB[9];
        TabALEA[6] = _CPB[10];

        TabSER[4] = _CPB[11];
        TabSER[5] = _CPB[12];

        TabALEA[7] = _CPB[13];
        TabALEA[8] = _CPB[14];

        TabSER[6] = _CPB[15];
        TabSER[7] = _CPB[16];

        TabALEA[9] = _CPB[17];
        TabALEA[10] = _CPB[18];
        TabALEA[11] = _CPB[19];
        TabALEA[12] = _CPB[20];

        _SERIAL = new string(TabSER);

        _ALEA13 = new string(TabALEA);
    }

    /// <summary>
    /// Example: _ALEA13 = "0123456789ABC" gives _CPC1 = "3579" (indexes 3, 5, 7, 9) and _CPC2 =
    /// "01".
    /// </summary>
    private void f_Extraire_CPC()
    {
        char[] TabCPC1 = new char[4];

        TabCPC1[0] = _ALEA13[3];
        TabCPC1[1] = _ALEA13[5];
        TabCPC1[2] = _ALEA13[7];
        TabCPC1[3] = _ALEA13[9];

        _CPC1 = "" + new string(TabCPC1);

        _CPC2 = _ALEA13.Substring(0, 2);
    }
    #endregion

    #region "Historisation fichier CP"
    /// <summary>
    /// Historise la cle poste locale courante
    /// </summary>
    private void f_Historiser_CP()
    {
        var Tab = new System.Collections.Generic.Dictionary<string, string>();
        Tab.Add(KEY_CP, _CP);
        Tab.Add(KEY_DOMAIN_NAME, _XML_DomainName);
        Tab.Add(KEY_MACHINE_NAME, _XML_MachineName);
        Tab.Add(KEY_DOMAIN_NAME_2, _XML_DomainName_2);
        Tab.Add(KEY_MACHINE_NAME_2, _XML_MachineName_2);
        Tab.Add(KEY_WINDOWS_PRODUCT_ID, _XML_WindowsProductId);
        Tab.Add(KEY_MACHINE_SERIAL_DD, _XML_SERIAL);
        Tab.Add(KEY_MACHINE_MOTHERBOARD_ID, _XML_MotherBoardId);
        Tab.Add(KEY_MACHINE_CPU_ID, _XML_CPUId);
        Tab.Add(KEY_VERSION, _XML_Version.ToString());
        // Stored with the VB Conversions format rather than the ISO helper used for the main
        // section.
        Tab.Add(KEY_DATE_GENERATION, Conversions.ToString(_XML_Date_Generation));
        Tab.Add(KEY_ERROR_CODE, _Code_Erreur);
        _Table_Xml_Historique.Add(Tab);
    }
    #endregion

    #region "Fichier cle poste"
    private bool f_Lire_Fichier_XML(string p_Path)
    {
        // Reset
        f_RAZ_CP();
        // Clearing the history here means a file without a history section leaves an empty list
        // only if GetDataInSection returns one.
        f_RAZ_Historique();

        // Ouverture du document en mode decryptage
        _oXmlCP.Load_ThisPath(p_Path);

        if (File.Exists(p_Path))
        {
            // The sections have to be decrypted before any GetValue call, because they are stored
            // encrypted by f_Ecrire_Fichier_XML.
            _oXmlCP.DecrypteDoc(_oCrypto.TDES_SP);
            
            // Premiere section Cle poste locale courante
            _CP = _oXmlCP.GetValue(SECTION_CP, KEY_CP, "");
            _XML_DomainName = _oXmlCP.GetValue(SECTION_CP, KEY_DOMAIN_NAME, "");
            _XML_MachineName = _oXmlCP.GetValue(SECTION_CP, KEY_MACHINE_NAME, "");
            _XML_WindowsProductId = _oXmlCP.GetValue(SECTION_CP, KEY_WINDOWS_PRODUCT_ID, "");
            _XML_SERIAL = _oXmlCP.GetValue(SECTION_CP, KEY_MACHINE_SERIAL_DD, "");
            _XML_MotherBoardId = _oXmlCP.GetValue(SECTION_CP, KEY_MACHINE_MOTHERBOARD_ID, "");
            _XML_DomainName_2 = _oXmlCP.GetValue(SECTION_CP, KEY_DOMAIN_NAME_2, "");
            _XML_MachineName_2 = _oXmlCP.GetValue(SECTION_CP, KEY_MACHINE_NAME_2, "");
            _XML_CPUId = _oXmlCP.GetValue(SECTION_CP, KEY_MACHINE_CPU_ID, "");
            // A missing version key defaults to "1", so a file saved without it goes through the
            // version 1 check; Conversion.Val reads the leading number, for example "2" gives 2.
            _XML_Version = (short)Math.Round(Conversion.Val(_oXmlCP.GetValue(SECTION_CP, KEY_VERSION, "1")));
            _XML_Date_Generation = DateTimeTools.ISOToDateTime(_oXmlCP.GetValue(SECTION_CP, KEY_DATE_GENERATION, DateTimeTools.DateTimeToISO(DateTime.MinValue)));

            // On recupere l'historique : arraylist de dico<string,string>
            _Table_Xml_Historique = _oXmlCP.GetDataInSection(SECTION_HISTORIQUE);

            return true;
        }
        else
            return false;
    }
    /// <summary>
    /// A fresh manager is built on the fixed key path each time, so a file that was read from
    /// another path is never overwritten.
    /// </summary>
    private void f_Ecrire_Fichier_XML()
    {
        // A l'ecriture on prend tout le temps le path
        _oXmlCP = new claXmlIniManager();
        _oXmlCP.Init_ThisPath(_XmlPathClePoste);

        _oXmlCP.SetValue(SECTION_CP, KEY_CP, _CP);
        _oXmlCP.SetValue(SECTION_CP, KEY_DOMAIN_NAME, _XML_DomainName);
        _oXmlCP.SetValue(SECTION_CP, KEY_MACHINE_NAME, _XML_MachineName);
        _oXmlCP.SetValue(SECTION_CP, KEY_WINDOWS_PRODUCT_ID, _XML_WindowsProductId);
        _oXmlCP.SetValue(SECTION_CP, KEY_MACHINE_SERIAL_DD, _XML_SERIAL);
        _oXmlCP.SetValue(SECTION_CP, KEY_MACHINE_MOTHERBOARD_ID, _XML_MotherBoardId);
        _oXmlCP.SetValue(SECTION_CP, KEY_DOMAIN_NAME_2, _XML_DomainName_2);
        _oXmlCP.SetValue(SECTION_CP, KEY_MACHINE_NAME_2, _XML_MachineName_2);
        _oXmlCP.SetValue(SECTION_CP, KEY_MACHINE_CPU_ID, _XML_CPUId);
        // Always writes the current version, not the value of _XML_Version that was read.
        _oXmlCP.SetValue(SECTION_CP, KEY_VERSION, VERSION_XML_ACTUELLE.ToString());
        _oXmlCP.SetValue(SECTION_CP, KEY_DATE_GENERATION, DateTimeTools.DateTimeToISO(_XML_Date_Generation));

        // Historique
        _oXmlCP.SetDataInSection(SECTION_HISTORIQUE, _Table_Xml_Historique);

        // Et on crypte le tout
        _oXmlCP.EncrypteSection(SECTION_CP, _oCrypto.TDES_SP);
        // Both sections are encrypted before Save so that f_Lire_Fichier_XML can decrypt them with
        // the same TDES value.
        _oXmlCP.EncrypteSection(SECTION_HISTORIQUE, _oCrypto.TDES_SP);

        _oXmlCP.Save();
    }

    /// <summary>
    /// Teste l'ecriture sur le fichier
    /// </summary>
    public void Verifier_Droits_Ecriture_Fichier_CP()
    {
        _Ecriture_Fichier_CP_Possible = FileTools.CanWrite(_XmlPathClePoste);
    }
    #endregion
    #region "Méthode de contrôle du fichier local"
    /// <summary>
    /// Any version other than 2, including the defaults 1 and 0, falls back to the version 1 rules.
    /// </summary>
    private bool f_Controle_Fichier_XML()
    {
        if (_XML_Version == VERSION_XML_ACTUELLE)
            return f_Controle_Fichier_XML_version_2();
        else
            return f_Controle_Fichier_XML_version_1();
    }

    /// <summary>
    /// Controle drive version 1
    /// </summary>
    private bool f_Controle_Fichier_XML_version_1()
    {
        var MachineInfo = new claMachineInfo1();
        // _SERIAL holds exactly 8 characters decoded from the key, so a stored serial of any other
        // length fails here with E#0105.
        if ((_XML_SERIAL ?? "") != (_SERIAL ?? ""))
        {
            _Code_Erreur = "E#0105";
            return false;
        }
        else if ((_XML_SERIAL ?? "") != (MachineInfo.SerialDD ?? ""))
        {
            _Code_Erreur = "E#0106";
            return false;
        }
        else if ((_XML_CPUId ?? "") != (MachineInfo.CPUId ?? ""))
        {
            _Code_Erreur = "E#0107";
            return false;
        }
        else if ((_XML_MotherBoardId ?? "") != (MachineInfo.MotherBoardId ?? ""))
        {
            _Code_Erreur = "E#0108";
            return false;
        }
        else if ((_XML_MachineName ?? "") != (MachineInfo.MachineName ?? ""))
        {
            _Code_Erreur = "E#0109";
            return false;
        }

        return true;
    }

    /// <summary>
    /// Controle drive version 2
    /// </summary>
    private bool f_Controle_Fichier_XML_version_2()
    {
        // Recalcul machine locale
        var machine = new claMachineInfo2(false);
        // Names are compared ignoring case, so a stored "PC-01" matches "pc-01"; when the first
        // stored name differs, a non-empty second name gets one more chance, failing with E#0113,
        // and an empty one fails with E#0109.
        if ((_XML_MachineName.ToLower() ?? "") != (machine.MachineName.ToLower() ?? ""))
        {
            if (_XML_MachineName_2.Length > 0)
            {
                if ((_XML_MachineName_2.ToLower() ?? "") != (machine.MachineName.ToLower() ?? ""))
                {
                    _Code_Erreur = "E#0113";
                    return false;
                }
            }
            else
            {
                _Code_Erreur = "E#0109";
                return false;
            }
        }

        // The domain follows the same fallback as the machine name, with E#0114 and E#0110, and is
        // only reached when the name passed; version 2 does not check the serial, CPU or
        // motherboard.
        if ((_XML_DomainName.ToLower() ?? "") != (machine.DomainName.ToLower() ?? ""))
        {
            if (_XML_DomainName_2.Length > 0)
            {
                if ((_XML_DomainName_2.ToLower() ?? "") != (machine.DomainName.ToLower() ?? ""))
                {
                    _Code_Erreur = "E#0114";
                    return false;
                }
            }
            else
            {
                _Code_Erreur = "E#0110";
                return false;
            }
        }

        return true;
    }
    #endregion
}
