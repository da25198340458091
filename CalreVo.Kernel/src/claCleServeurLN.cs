using System;
using System.IO;

using Microsoft.VisualBasic.CompilerServices;

namespace CalreVo.Kernel;

public class claCleServeurLN : claClePosteRoot
{
    #region "Champs"
    string _Path;
    string _TCP = "1";
    string _HASH = "";
    #endregion

    #region "Constructeurs / Destructeur"
    public claCleServeurLN() : base()
    {
        _Type_Cle = eTypeClePoste.ServeurLN;
        _Path = "";
        f_RAZ_CP();
    }

    ~claCleServeurLN()
    {
    }
    #endregion

    #region "Accesseur"
    /// <summary>
    /// Seul le hash du path est connu dans la cle serveur
    /// </summary>
    public string HASH
    {
        get
        {
            return _HASH;
        }
    }

    public string Path
    {
        get
        {
            return _Path;
        }
    }
    #endregion

    #region "Methodes"
    public bool Generer_CP(string p_Directory_Path)
    {
        string CP;
        string resultCrypte;
        string CPBCRC16;

        // On reinitialise
        p_Directory_Path = p_Directory_Path.Trim().ToLower();
        p_Directory_Path = p_Directory_Path.TrimEnd('\\');

        if (string.IsNullOrWhiteSpace(p_Directory_Path))
        {
            _Code_Erreur = "E#0117";
            return false;
        }

        if (!p_Directory_Path.StartsWith(@"\\"))
        {
            _Code_Erreur = "E#0118";
            return false;
        }

        _Path = p_Directory_Path;

        f_RAZ_CP();

        // On calcule le hachage MD5 du path
        _HASH = NumerationTools.Calculer_Hachage_MD5(_Path);

        // On prend les 21 premiers caractères (sur 32)
        _CPB = _HASH.Substring(0, 21);

        f_Extraire_CPC();

        // le CRC16 est calcule depuis la clé type + CPB
        _CRC16 = NumerationTools.Calculer_CRC_16(_TCP + _CPB);

        // on crypte le CRC pour cacher l'algo
        CPBCRC16 = NumerationTools.XorHexa(_CRC16, CLE_CRC16);

        // on rajoute la CPB au CRC pour l'avoir en base 32
        resultCrypte = NumerationTools.Convert_Hexa_To_Base32(_CPB + CPBCRC16);

        // Le résultat retourné est la valeur en Base 32 à laquelle on rajoute le type de clè devant
        CP = _TCP + resultCrypte;

        // Controle de la cle generee
        if (CP.Length != 21)
        {
            _Code_Erreur = "E#0101";
            return false;
        }

        // Et on grp tout ca par 4
        _CP = StringTools.Grouper(CP, 4, "-");

        return true;
    }

    /// <summary>
    /// Decompose la cle serveur et valide son integrite
    /// </summary>
    public bool Decomposer_et_Valider_CP(string p_File_Path, string p_CP)
    {
        // On determine le path du fichier
        _Path = System.IO.Path.GetDirectoryName(p_File_Path).ToLower();

        // On calcule le hachage MD5 du path
        _HASH = NumerationTools.Calculer_Hachage_MD5(_Path);

        if (!Decomposer_CP(p_CP))
            return false;

        if (_CPB != _HASH.Substring(0, 21))
        {
            _Code_Erreur = "E#0115";
            return false;
        }

        _Valide = true;
        return true;
    }

    public override bool Decomposer_CP(string p_CP)
    {
        // reset
        f_RAZ_CP();

        _CP = p_CP;
        if (f_Decomposer_CP_B32())
        {
            return true;
        }

        return false;
    }
    #endregion

    #region "Fonctions Protégées"
    private bool f_Decomposer_CP_B32()
    {
        string CleLocaleTYPE;
        string CleLocaleSansTirets;
        string CleLocaleB32;
        string CleLocaleNBCRC16;

        CleLocaleSansTirets = _CP.Replace("-", "").Trim();

        // On controle longueur cle locale
        if (CleLocaleSansTirets.Length != 21)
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

        // On decoupe aussi le premier caractère (type de clé)
        CleLocaleTYPE = CleLocaleSansTirets.Substring(0, 1);
        CleLocaleB32 = CleLocaleSansTirets.Substring(1);

        // Si le type n'est pas serveur
        if (CleLocaleTYPE != _TCP)
        {
            _Code_Erreur = "E#0116";
            return false;
        }

        // on converti la cle base 32 en hexa
        CleLocaleB32 = NumerationTools.Convert_Base32_To_Hexa(CleLocaleB32);

        _CPB = CleLocaleB32.Substring(0, 21);

        CleLocaleNBCRC16 = CleLocaleB32.Substring(21);

        // Controle du CRC 16 (On rajoute le type de cle pour le CRC)
        _CRC16 = NumerationTools.Calculer_CRC_16(CleLocaleTYPE + _CPB);

        if ((NumerationTools.XorHexa(_CRC16, CLE_CRC16) ?? "") != (CleLocaleNBCRC16 ?? ""))
        {
            _Code_Erreur = "E#0104";
            return false;
        }

        f_Extraire_CPC();

        return true;
    }

    private void f_Extraire_CPC()
    {
        char[] TabCPC1 = new char[4];

        TabCPC1[0] = _CPB[3];
        TabCPC1[1] = _CPB[5];
        TabCPC1[2] = _CPB[7];
        TabCPC1[3] = _CPB[9];

        _CPC1 = "" + new string(TabCPC1);

        _CPC2 = _CPB.Substring(0, 2);
    }
    #endregion
}
