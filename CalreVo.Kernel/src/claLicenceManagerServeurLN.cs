/*
 * Manages the named licence files of a server directory: it lists the .vla files in that
 * directory, reads the product catalogue and checks activation keys before they are added to a
 * licence. Charger_Licences_Serveur is the entry point. It resets the dataset, builds the machine
 * key, loads the decrypted product file into Lic_Produit, then reads every licence file into
 * lic_licence. Declarer_CA, Charger_Fichier_Licence and Ecrire_Fichier_Licence all rely on that
 * state. They use the product rows, the _oXmlPro options and the directory write flag. The
 * _Code_Erreur and _Message_Erreur fields hold the result of the last failing step for callers to
 * read.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Xml;

namespace CalreVo.Kernel
{
public class claLicenceManagerServeurLN
{
  #region "Variables privées"

  // Requête
  private claCleServeurLN _oClePoste;
  /// <summary>
  /// Used by Declarer_CA to check a key's trace and by Ouvrir_Fichier_Licence_Application to check
  /// a licence's SLN key.
  /// </summary>
  private claBlacklistLN _oBlacklist;
  private string _Version_Application;
  /// <summary>
  /// Localised texts for error messages and descriptions, each looked up by code with a fallback
  /// text.
  /// </summary>
  private ClaLocalisation _oLocal = new ClaLocalisation("calrevo.kernel.renbetec");

  /// <summary>
  /// Lower-cased copy of the directory given to Charger_Licences_Serveur; empty until that call.
  /// </summary>
  private string _Path_Repertoire_Serveur;

  // Résultats
  private dsLicencesNommees _dsLicences;

  // Check Options
  private bool _Ecriture_Repertoire_Licence_Possible;
  /// <summary>
  /// When true, Declarer_CA also runs the expiry check on each activation key.
  /// </summary>
  private bool _Mode_VSW;


  // Fichier produits
  public const string VLA_APP = "Volume_Licence_Administration";
  public const string FILENAME_XML_PRODUCTS = "server-products.xml";
  /// <summary>
  /// Full path of the product catalogue, set each time f_Charger_Fichier_Produits runs.
  /// </summary>
  private string _XmlPathProduits = "";
  /// <summary>
  /// Read from the catalogue's general section; stays DateTime.MinValue when the key is absent.
  /// </summary>
  private DateTime _Date_Fichier_Produits;
  private ClaCryptographie _oCryptoLicence;
  private string _Nom_Produit;
  /// <summary>
  /// The _LIC_* fields are default product settings that Ouvrir_Fichier_Licence_Application copies
  /// onto every licence it opens, so callers set them through the properties first.
  /// </summary>
  private byte _LIC_IL;
  private byte _LIC_VL;
  private string _LIC_CLV;
  private byte _LIC_NbParties;
  private bool _LIC_AvecCRCE;
  /// <summary>
  /// "0000" is the value the CRCE checks treat as "no code".
  /// </summary>
  private string _LIC_CRCE;
  private bool _LIC_DL2023;

  // Erreurs
  private string _Code_Erreur;
  /// <summary>
  /// Filled by Charger_Licences_Serveur when the machine key fails or the directory listing throws.
  /// </summary>
  private string _Message_Erreur;
  private string _Texte_Statut;

  // Sections XML
  private const string SECTION_GENERAL = "general";

  // Cles XML
  private const string KEY_DATE_FICHIER = "date-fichier";
  /// <summary>
  /// Decrypted product catalogue; it stays null until f_Charger_Fichier_Produits runs, so product
  /// lookups before Charger_Licences_Serveur would throw.
  /// </summary>
  private claXmlIniManager _oXmlPro;
  private ClaCryptographie _oCryptoProduit;

  #endregion

  #region "Methodes publiques"

  /// <summary>
  /// Puts every option and product setting into its neutral default, with no write access and
  /// "0000" as the CRCE, and creates an empty dataset before building the key and blacklist
  /// objects.
  /// </summary>
  public claLicenceManagerServeurLN()
  {
    // Requête
    _Version_Application = "";

    // Options
    _Ecriture_Repertoire_Licence_Possible = false;
    _Mode_VSW = false;

    _Date_Fichier_Produits = DateTime.MinValue;

    _Nom_Produit = "";
    _LIC_IL = 0;
    _LIC_VL = 0;
    _LIC_CRCE = "0000";
    _LIC_CLV = "";
    _LIC_NbParties = 0;
    _LIC_DL2023 = false;
    _LIC_AvecCRCE = false;

    _XmlPathProduits = "";

    _Code_Erreur = "";
    _Message_Erreur = "";
    _Texte_Statut = "";
    _Path_Repertoire_Serveur = "";

    // traitement d'initialisation
    f_RAZ_Listes_Licences();
    // Called after f_RAZ_Listes_Licences so the licence is built while a dataset exists.
    Initialiser_Nouvelle_Licence();
    _oClePoste = new claCleServeurLN();
    _oBlacklist = new claBlacklistLN();
  }
  /// <summary>
  /// Replaced through Declarer_CA whenever a ClaCleActivation constructor hands back a different
  /// key object through its ref parameter.
  /// </summary>
  public claCleServeurLN ClePoste
  {
    get { return _oClePoste; }
    set { _oClePoste = value; }
  }
  internal claBlacklistLN Blacklist
  {
    get { return _oBlacklist; }
    set { _oBlacklist = value; }
  }
  // Requête
  public string Version_Application
  {
    get { return _Version_Application; }
    set { _Version_Application = value; }
  }
  public ClaLocalisation Local
  {
    get { return _oLocal; }
  }
  /// <summary>
  /// Always lower case, e.g. "D:\Lic" is stored as "d:\lic".
  /// </summary>
  public string Path_Repertoire_Serveur
  {
    get { return _Path_Repertoire_Serveur; }
  }

  // Résultats
  public dsLicencesNommees dsLicences
  {
    get { return _dsLicences; }
    set { _dsLicences = value; }
  }
  // Options
  public bool Mode_VSW
  {
    get { return _Mode_VSW; }
    set { _Mode_VSW = value; }
  }
  /// <summary>
  /// Only meaningful after Verifier_Droits_Ecriture_Repertoire, which Charger_Licences_Serveur
  /// calls; before that it is false.
  /// </summary>
  public bool Ecriture_Fichier_Licence_Possible
  {
    get { return _Ecriture_Repertoire_Licence_Possible; }
  }

  /// <summary>
  /// Error code left by the product, configuration-number or CRCE search, or by a failed activation
  /// key, e.g. "E#0852" when the key's product is not in the catalogue.
  /// </summary>
  public string Code_Erreur
  {
    get { return _Code_Erreur; }
  }
  public string Message_Erreur
  {
    get { return _Message_Erreur; }
  }
  public string Texte_Statut
  {
    get { return _Texte_Statut; }
  }

  /// <summary>
  /// Default product identifiers applied by Ouvrir_Fichier_Licence_Application; they are not read
  /// from the catalogue.
  /// </summary>
  public byte LIC_IL
  {
    get { return _LIC_IL; }
    set { _LIC_IL = value; }
  }
  public byte LIC_VL
  {
    get { return _LIC_VL; }
    set { _LIC_VL = value; }
  }
  public string LIC_CLV
  {
    get { return _LIC_CLV; }
    set { _LIC_CLV = value; }
  }
  public byte LIC_NbParties
  {
    get { return _LIC_NbParties; }
    set { _LIC_NbParties = value; }
  }
  public bool LIC_DL2023
  {
    get { return _LIC_DL2023; }
    set { _LIC_DL2023 = value; }
  }

  public bool LIC_AvecCRCE
  {
    get { return _LIC_AvecCRCE; }
    set { _LIC_AvecCRCE = value; }
  }
  public string LIC_CRCE
  {
    get { return _LIC_CRCE; }
    set { _LIC_CRCE = value; }
  }
  public string Nom_Produit
  {
    get { return _Nom_Produit; }
    set { _Nom_Produit = value; }
  }

  /// <summary>
  /// Delegates to the machine key object; the outcome and any error code live on ClePoste.
  /// </summary>
  public bool Generer_CP(string p_Path)
  {
    return ClePoste.Generer_CP(p_Path);
  }

  /// <summary>
  /// Méthode qui charge les fichiers de licences d'un répertoire. 
  /// </summary>
  public bool Charger_Licences_Serveur(string p_Path)
  {
    // Errors from a previous load are cleared so callers see only this call's outcome.
    _Code_Erreur = "";
    _Message_Erreur = "";
    _Path_Repertoire_Serveur = p_Path.ToLower();
    // Must run after the path is stored because the test file is written into
    // _Path_Repertoire_Serveur.
    Verifier_Droits_Ecriture_Repertoire();
    // The dataset is replaced before the catalogue is loaded, so the product rows and licence rows
    // always belong to the same fresh instance.
    f_RAZ_Listes_Licences();
    if (!ClePoste.Generer_CP(_Path_Repertoire_Serveur))
    {
      // Substring(2) drops the first two characters of the key's error code, e.g. "E#0123" becomes
      // "[0123] ...". The dataset is already empty at this point, so a failed key leaves no
      // licences listed.
      _Message_Erreur = "[" + ClePoste.Code_Erreur.Substring(2) + "]" + " " + _oLocal.GetText(0, "_#0346", "Clé SLN non valide.");
      return false;
    }
    // Products must be loaded before the licence list, because each licence row is linked to its
    // Lic_Produit parent row and its options come from _oXmlPro.
    f_Charger_Fichier_Produits();

    return f_Charger_Liste_Licences();
  }
  /// <summary>
  /// Runs a chain of checks on one activation key string for a licence and returns the resulting
  /// key object. The product and configuration-number checks can return early. Each later check
  /// runs only while the key is still valid, so the first failing check decides the error code and
  /// message.
  /// </summary>
  public ClaCleActivation Declarer_CA(ref ClaLicenceNommee p_oLicence, string p_chaine_CA, byte p_partie)
  {
    // On an unknown or mismatched product, the key object is still built from the licence's
    // current product fields so that the licence can attach an error message to it.
    if (!f_Chercher_Produit(ref p_oLicence, p_chaine_CA))
    {
      ClaCleActivation functionReturnValue = default(ClaCleActivation);
      claClePosteRoot w_oCle = _oClePoste;
      // The constructor takes the key by ref, so whatever it leaves in w_oCle is stored back into
      // _oClePoste.
      functionReturnValue = new ClaCleActivation(ref w_oCle, ClaCleActivation.eTypeCleActivation.ServeurLN, p_oLicence.LIC_IL, p_oLicence.LIC_VL, p_oLicence.LIC_CLV, p_oLicence.LIC_DL2023);
      _oClePoste = (claCleServeurLN)w_oCle;
      functionReturnValue.Code_Erreur = _Code_Erreur;
      p_oLicence.Set_Message_Erreur_CA(ref functionReturnValue);
      return functionReturnValue;
    }

    // The configuration number comes from the key string; a new licence (NC 0) adopts it, and an
    // existing one must match it.
    if (!f_Chercher_Numero_Configuration(ref p_oLicence, p_chaine_CA))
    {
      ClaCleActivation functionReturnValue = default(ClaCleActivation);
      claClePosteRoot w_oCle = _oClePoste;
      functionReturnValue = new ClaCleActivation(ref w_oCle, ClaCleActivation.eTypeCleActivation.ServeurLN, p_oLicence.LIC_IL, p_oLicence.LIC_VL, p_oLicence.LIC_CLV, p_oLicence.LIC_DL2023);
      _oClePoste = (claCleServeurLN)w_oCle;
      functionReturnValue.Code_Erreur = _Code_Erreur;
      p_oLicence.Set_Message_Erreur_CA(ref functionReturnValue);
      return functionReturnValue;
    }

    claClePosteRoot w_oClePoste = _oClePoste;
    ClaCleActivation w_oCA = new ClaCleActivation(ref w_oClePoste, ClaCleActivation.eTypeCleActivation.ServeurLN, p_oLicence.LIC_IL, p_oLicence.LIC_VL, p_oLicence.LIC_CLV, p_oLicence.LIC_DL2023);
    _oClePoste = (claCleServeurLN)w_oClePoste;
    // The key object inherits the licence's configuration number, which the duplicate check
    // further down compares by (IL, NC).
    w_oCA.LIC_NC = p_oLicence.LIC_NC;

    // The string is regrouped before decomposition; Valider_CA only runs when decomposition
    // succeeds.
    p_chaine_CA = ClaCleActivation.Grouper_CA(p_chaine_CA);
    if (w_oCA.Decomposer_CA(p_chaine_CA) == true)
    {
      w_oCA.Valider_CA();
      // The expiry check applies only in VSW mode; in other modes an expired key can still pass
      // here.
      if (_Mode_VSW == true)
      {
        w_oCA.Valider_Cle_Perimee();
      }
    }

    //9.0.1 Partie 2 et 3 ajoutées
    if (w_oCA.Valide == true)
    {
      // The part number and the CRCE flag come from the caller and from the licence's product
      // settings.
      w_oCA.Valider_Partie(p_partie, p_oLicence.LIC_AvecCRCE);
    }

    if (w_oCA.Valide == true)
    {
      // A CRCE conflict returns at once, with the manager's code "E#0855" copied onto the key.
      if (f_Chercher_CRCE(ref p_oLicence, w_oCA) == false)
      {
        w_oCA.Code_Erreur = _Code_Erreur;
        p_oLicence.Set_Message_Erreur_CA(ref w_oCA);
        return w_oCA;
      }
    }
    if (w_oCA.Valide == true)
    {
      // Only a brand-new licence that replaces nothing is checked against the licences already
      // listed in the directory.
      if ((p_oLicence.Nouvelle == true) & (p_oLicence.Remplacement == false))
      {
        f_Controler_Doublon_Licence_Liste(ref p_oLicence, ref w_oCA);
      }
    }
    if (w_oCA.Valide == true)
    {
      // Checks the key against the keys already declared on this licence.
      p_oLicence.Controler_CA_Doublon(w_oCA);
    }
    if (w_oCA.Valide == true)
    {
      _oBlacklist.Verifier_CA_Trace(w_oCA, p_oLicence.Trace_CA_BL);
    }

    // Copies the key's own code to the manager so that Code_Erreur reflects the last failure from
    // any step.
    if (w_oCA.Valide == false)
    {
      _Code_Erreur = w_oCA.Code_Erreur;
    }
    p_oLicence.Set_Message_Erreur_CA(ref w_oCA);
    return w_oCA;
  }
  /// <summary>
  /// The new licence is bound to this manager and to the current machine key.
  /// </summary>
  public ClaLicenceNommee Initialiser_Nouvelle_Licence()
  {
    claLicenceManagerServeurLN w_oManager = this;
    return new ClaLicenceNommee(ref w_oManager, _oClePoste, true);
  }
  public ClaLicenceNommee Ouvrir_Fichier_Licence_Application(string p_path, bool p_Verifier_Reseau = true)
  {
    claLicenceManagerServeurLN w_oManager = this;
    // The licence is created as not-new, since it opens an existing application file.
    ClaLicenceNommee p_oLicence = new ClaLicenceNommee(ref w_oManager, false);

    // Every return path, including failures, first copies the manager's default product settings
    // onto the licence, so callers always see a product.
    if (!p_oLicence.Verifier_Disponibilite_Fichier_Licence(p_path, p_Verifier_Reseau))
    {
      f_Set_Produit_Licence(p_oLicence);
      return p_oLicence;
    }

    // The file is read against the manager's default IL, VL and CRCE, not against a catalogue
    // entry.
    if (!p_oLicence.Lire_Fichier_Licence(p_path, _LIC_IL, _LIC_VL, _LIC_CRCE))
    {
      f_Set_Produit_Licence(p_oLicence);
      return p_oLicence;
    }

    f_Set_Produit_Licence(p_oLicence);

    // A blacklisted SLN key returns the licence without its key, user or server lists.
    if (_oBlacklist.Verifier_cle_SLN(p_oLicence) == false)
    {
      return p_oLicence;
    }

    p_oLicence.Charger_Liste_CA();
    p_oLicence.Charger_Liste_Users();
    p_oLicence.Charger_Liste_Servers();
    return p_oLicence;
  }
  public ClaLicenceNommee Charger_Fichier_Licence(string p_path)
  {
    ClaLicenceNommee p_oLicence;
    dsLicencesNommees.Lic_ProduitRow w_RowProduit;
    Dictionary<string, string> w_Dic_Opt;

    claLicenceManagerServeurLN w_oManager = this;
    // Created as new, like the licences built in f_Charger_Liste_Licences.
    p_oLicence = new ClaLicenceNommee(ref w_oManager, true);

    // Lecture et validation du fichier de licence
    if (p_oLicence.Lire_Fichier_Licence(p_path, true, true) == false)
    {
      // A failed read only stops here when the file was not moved; a moved file carries on to the
      // product lookup and list loading.
      if (p_oLicence.Fichier_deplace == false)
      {
        return p_oLicence;
      }
    }

    // Position sur le produit 
    string w_cleProduit = ClaLicenceManagerRoot.Construire_Cle_Produit(p_oLicence.LIC_IL, p_oLicence.LIC_VL);
    // The product key built from IL and VL must exist in the catalogue loaded by
    // Charger_Licences_Serveur.
    w_RowProduit = this.dsLicences.Lic_Produit.FindByCle_Produit(w_cleProduit);
    if ((w_RowProduit == null))
    {
      p_oLicence.Description = "Internal Error - Product not found";
      return p_oLicence;
    }
    // Product options come from the "opt" data of the same catalogue section.
    w_Dic_Opt = _oXmlPro.GetData(w_cleProduit, "opt");
    p_oLicence.Set_Produit(w_RowProduit, w_Dic_Opt);

    // Keys and licence options are loaded only from a file that was actually loaded, while users,
    // servers and the connection log are always read.
    if (p_oLicence.Fichier_charge == true)
    {
      p_oLicence.Charger_Liste_CA();
      p_oLicence.Charger_Options_Licence();
    }
    p_oLicence.Charger_Liste_Users();
    p_oLicence.Charger_Liste_Servers();
    p_oLicence.Lire_Fichier_Journal_Connexions();
    return p_oLicence;
  }


  /// <summary>
  /// Refuses to write when the last directory test failed, and reports E#0408 on the licence
  /// instead.
  /// </summary>
  public bool Ecrire_Fichier_Licence(ref ClaLicenceNommee p_oLicence, bool p_Accepter_Accreditations_Perimees)
  {
    if (_Ecriture_Repertoire_Licence_Possible == false)
    {
      p_oLicence.Set_Message_Erreur_Licence("E#0408", "");
      return false;
    }
    return p_oLicence.Ecrire_Fichier_Licence(p_Accepter_Accreditations_Perimees);
  }
  public void Fermer_Fichier_Licence(ref ClaLicenceNommee p_oLicence)
  {
    p_oLicence.Fermer_Fichier_Licence();
  }
  /// <summary>
  /// Writes a small XML file with a timestamped name, checks that it exists and deletes it. Any
  /// exception, including one from the delete, leaves the flag false.
  /// </summary>
  public void Verifier_Droits_Ecriture_Repertoire()
  {
    // Reset first so that a failure partway through never leaves an earlier true value.
    _Ecriture_Repertoire_Licence_Possible = false;
    try
    {
      string path = Path.Combine(_Path_Repertoire_Serveur, "writingtest." + DateTimeTools.NowToFileNameString() + ".xml");
      XmlDocument _Doc = new XmlDocument();
      _Doc.LoadXml("<?xml version=\"1.0\" encoding=\"UTF-8\"?><sections></sections>");
      _Doc.Save(path);
      if (File.Exists(path) == false)
      {
        throw new Exception("Test File Not Created");
      }
      File.Delete(path);
      _Ecriture_Repertoire_Licence_Possible = true;
    }
    catch (Exception)
    {
      _Ecriture_Repertoire_Licence_Possible = false;
    }
  }
  #endregion

  #region "Privees"
  /// <summary>
  /// Méthode qui charge la liste des fichiers de licences du répertoire serveur.
  /// </summary>
  private bool f_Charger_Liste_Licences()
  {
    // Builds one lic_licence row per .vla file found directly in the server directory, with a user
    // count and a summary for each.
    ReadOnlyCollection<string> files = default(ReadOnlyCollection<string>);
    dsLicencesNommees.lic_licenceRow rowLicence;
    bool WithErrMess = true;
    dsLicencesNommees.Lic_ProduitRow w_RowProduit;
    Dictionary<string, string> w_Dic_Opt;
    ClaLicenceNommee p_oLicence;

    // A missing directory is not an error: the list stays empty and the method returns true.
    if (Directory.Exists(_Path_Repertoire_Serveur) == false)
    {
      return true;
    }

    try
    {
      // Only the top level is searched, so licence files in subfolders are not listed.
      files = My.MyProject.Computer.FileSystem.GetFiles(_Path_Repertoire_Serveur, Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, "*.vla");
    }
    catch (Exception ex)
    {
      _Message_Erreur = ex.Message;
      return false;
    }

    foreach (string fileFullName in files)
    {
      // The row is created before the duplicate test; when (IL, NC) is already present it is
      // dropped without being added, so the first file found wins.
      rowLicence = _dsLicences.lic_licence.Newlic_licenceRow();
      WithErrMess = true;
      claLicenceManagerServeurLN w_oManager = this;
      p_oLicence = new ClaLicenceNommee(ref w_oManager, true);
      // A failed read still produces a row, but its description carries the error and no product
      // data is loaded.
      if (p_oLicence.Lire_Fichier_Licence(fileFullName, false, true) == false)
      {
        WithErrMess = false;
      }

      if (_dsLicences.lic_licence.Rows.Contains(new object[] { p_oLicence.LIC_IL, p_oLicence.LIC_NC }) == false)
      {
        rowLicence.Path = fileFullName;
        rowLicence.IL = p_oLicence.LIC_IL;
        rowLicence.VL = p_oLicence.LIC_VL;
        rowLicence.Cle_Produit = ClaLicenceManagerRoot.Construire_Cle_Produit(rowLicence.IL, rowLicence.VL);
        rowLicence.NC = p_oLicence.LIC_NC;
        rowLicence.CRCE = p_oLicence.LIC_CRCE;
        rowLicence.Nb_Users_Perm = 0;
        rowLicence.Nb_Users_Temp = 0;
        rowLicence.str_Users_Perm = "";
        rowLicence.str_Users_Temp = "";
        rowLicence.DL_Date = DateTime.MinValue;
        // A readable file whose product key is missing from the catalogue is turned into an error
        // row with code E#0405.
        if ((WithErrMess == true) && (_dsLicences.Lic_Produit.Rows.Contains(rowLicence.Cle_Produit) == false))
        {
          p_oLicence.Set_Message_Erreur_Licence("E#0405", "Internal Error - Product not found");
          WithErrMess = false;
        }
        if ((WithErrMess == true))
        {
          rowLicence.Description = p_oLicence.Description;
          // The parent product row is reached through the table's first parent relation, which the
          // cast expects to link to Lic_Produit.
          w_RowProduit = (dsLicencesNommees.Lic_ProduitRow)rowLicence.GetParentRow(_dsLicences.lic_licence.ParentRelations[0]);
          w_Dic_Opt = _oXmlPro.GetData(rowLicence.Cle_Produit, "opt");
          p_oLicence.Set_Produit(w_RowProduit, w_Dic_Opt);
          p_oLicence.Charger_Liste_CA();
          p_oLicence.Charger_Liste_Users();
          rowLicence.Nb_Users_Perm = p_oLicence.NU_Perm;
          rowLicence.Nb_Users_Temp = p_oLicence.NU_Temp;
          rowLicence.DL_Date = p_oLicence.DL_Date;
          // Summaries read "taken / total", e.g. 3 of 10 permanent seats in use gives "3 / 10". A
          // count of zero leaves the string empty.
          if (p_oLicence.NU_Perm > 0)
          {
            int w_NbPris = p_oLicence.Get_Nb_Users_Pris(false, false);
            rowLicence.str_Users_Perm = w_NbPris.ToString() + " / " + p_oLicence.NU_Perm;
          }
          if (p_oLicence.NU_Temp > 0)
          {
            int w_NbPris = p_oLicence.Get_Nb_Users_Pris(false, true);
            rowLicence.str_Users_Temp = w_NbPris.ToString() + " / " + p_oLicence.NU_Temp;
          }
        }
        else
        {
          // Error rows append the localised word for error and the licence's message to its
          // description.
          rowLicence.Description = p_oLicence.Description + " --> " + _oLocal.GetText(0, "_#0083", "Erreur") + " " + p_oLicence.Message_Erreur;
        }
        // Keeps only the first line of the description for display.
        rowLicence.Description_1ere_ligne = StringTools.Get_1stLine(rowLicence.Description, true);
        p_oLicence.Fermer_Fichier_Licence();
        _dsLicences.lic_licence.Addlic_licenceRow(rowLicence);
      }
    }
    return true;
  }

  /// <summary>
  /// Loads the encrypted product catalogue from the company's common application-data folder, under
  /// the VLA_APP subfolder. It decrypts the catalogue and turns every section except "general" into
  /// a Lic_Produit row keyed by the section name.
  /// </summary>
  private void f_Charger_Fichier_Produits()
  {
    _XmlPathProduits = Path.Combine(claXmlIniManager.Get_CommonAppData_Company_Path(), VLA_APP);
    _XmlPathProduits = Path.Combine(_XmlPathProduits, FILENAME_XML_PRODUCTS);

    _oCryptoProduit = new ClaCryptographie("<PRODUCTS_TDES_KEY>", "<PRODUCTS_TDES_IV>");
    _oXmlPro = new claXmlIniManager();
    _oXmlPro.Load_ThisPath(_XmlPathProduits);
    // The whole document is decrypted in memory before any value is read.
    _oXmlPro.DecrypteDoc(_oCryptoProduit.TDES_SP);
    _Date_Fichier_Produits = Conversions.ToDate(_oXmlPro.GetValue(SECTION_GENERAL, KEY_DATE_FICHIER, DateTimeTools.DateTimeToISO(DateTime.MinValue)));

    dsLicencesNommees.Lic_ProduitRow w_rowPro;
    foreach (string sectionName in _oXmlPro.Sections)
    {
      // The general section holds catalogue data such as the file date, not a product.
      if ((sectionName ?? "") != (SECTION_GENERAL ?? ""))
      {
        w_rowPro = _dsLicences.Lic_Produit.NewLic_ProduitRow();
        w_rowPro.Cle_Produit = sectionName;
        w_rowPro.Nom_Produit = _oXmlPro.GetValue(sectionName, "nom_produit", "");
        w_rowPro.Nom_Version = _oXmlPro.GetValue(sectionName, "nom_version", "");
        // Conversion.Val reads the leading number of the text, e.g. "12abc" gives 12, and a
        // missing key falls back to "0".
        w_rowPro.IL = (byte)Math.Round(Conversion.Val(_oXmlPro.GetValue(sectionName, "il", "0")));
        w_rowPro.VL = (byte)Math.Round(Conversion.Val(_oXmlPro.GetValue(sectionName, "vl", "0")));
        w_rowPro.CLV = _oXmlPro.GetValue(sectionName, "clv", "");
        w_rowPro.Nb_Parties = (int)Math.Round(Conversion.Val(_oXmlPro.GetValue(sectionName, "nb_parties", "0")));
        // Flags default to "False" when absent and must otherwise be text that
        // Conversions.ToBoolean accepts.
        w_rowPro.AvecCRCE = Conversions.ToBoolean(_oXmlPro.GetValue(sectionName, "aveccrce", "False"));
        w_rowPro.DL2023 = Conversions.ToBoolean(_oXmlPro.GetValue(sectionName, "dl2023", "False"));
        _dsLicences.Lic_Produit.AddLic_ProduitRow(w_rowPro);
      }
    }
  }


  /// <summary>
  /// Reads IL and VL from the key string and makes sure the licence uses the matching catalogue
  /// product. A licence with no product yet (IL 0) takes the key's product.
  /// </summary>
  private bool f_Chercher_Produit(ref ClaLicenceNommee p_oLicence, string p_chaine_CA)
  {
    // position de l'offset sur le produit concerné par la clé
    // si le produit de la clé n'est pas connu, on le met par défaut...
    // c'est pour le cas d'une nouvelle licence

    string w_cleProduit = "";
    dsLicencesNommees.Lic_ProduitRow w_rowPro;
    byte w_IL = 0;
    byte w_VL = 0;
    Dictionary<string, string> w_Dic_Opt;

    if (ClaCleActivation.Extraire_Produit(p_chaine_CA, ref w_IL, ref w_VL) == false)
    {
      _Code_Erreur = "E#0851";
      return false;
    }

    if (p_oLicence.LIC_IL > 0)
    {
      // A key for a different IL is rejected with E#0856 because a licence holds only one product
      // line.
      if (w_IL != p_oLicence.LIC_IL)
      {
        _Code_Erreur = "E#0856";
        return false;
      }
      // Same IL and VL means the licence already has the right product, so nothing is reloaded.
      if (w_VL == p_oLicence.LIC_VL)
      {
        return true;
      }
      // A key with the same IL but another VL moves the licence to that version; its existing keys
      // are removed first.
      p_oLicence.Supprimer_Toutes_CA();
    }
    w_cleProduit = ClaLicenceManagerRoot.Construire_Cle_Produit(w_IL, w_VL);
    w_rowPro = _dsLicences.Lic_Produit.FindByCle_Produit(w_cleProduit);

    // E#0852 is set when the IL/VL pair has no section in the catalogue, e.g. IL 5 with VL 2 and
    // no such section.
    if ((w_rowPro == null))
    {
      _Code_Erreur = "E#0852";
      return false;
    }

    w_Dic_Opt = _oXmlPro.GetData(w_cleProduit, "opt");
    p_oLicence.Set_Produit(w_rowPro, w_Dic_Opt);
    return true;
  }
  /// <summary>
  /// Overwrites the licence's product fields with the manager's defaults, whatever the file
  /// contained.
  /// </summary>
  private void f_Set_Produit_Licence(ClaLicenceNommee p_oLicence)
  {
    p_oLicence.LIC_IL = _LIC_IL;
    p_oLicence.LIC_VL = _LIC_VL;
    p_oLicence.LIC_CRCE = _LIC_CRCE;
    p_oLicence.Nom_Produit = _Nom_Produit;
    p_oLicence.LIC_CLV = _LIC_CLV;
    p_oLicence.LIC_NbParties = _LIC_NbParties;
    p_oLicence.LIC_AvecCRCE = _LIC_AvecCRCE;
    p_oLicence.LIC_DL2023 = _LIC_DL2023;
  }

  // GESTION des LISTES
  protected void f_RAZ_Listes_Licences()
  {
    // Creating a new dataset discards both the product rows and the licence rows.
    _dsLicences = new dsLicencesNommees();
  }
  private bool f_Controler_Doublon_Licence_Liste(ref ClaLicenceNommee p_oLicence, ref ClaCleActivation p_oCA)
  {
    // (IL, NC) is the lic_licence key, so a second licence with the same product line and
    // configuration number counts as a duplicate.
    if (_dsLicences.lic_licence.Rows.Contains(new object[] { p_oCA.LIC_IL, p_oCA.LIC_NC }))
    {
      p_oCA.Declarer_CA_Doublon_Licence();
      p_oLicence.Set_Message_Erreur_CA(ref p_oCA);
      return false;
    }
    return true;
  }
  /// <summary>
  /// Adds a row for a licence unless its (IL, NC) is already listed, and totals its seats from its
  /// activation keys.
  /// </summary>
  private void f_Ajouter_Licence_Liste(ClaLicenceNommee p_oLicence)
  {
    dsLicencesNommees.lic_licenceRow rowLicence;
    if (_dsLicences.lic_licence.Rows.Contains(new object[] { p_oLicence.LIC_IL, p_oLicence.LIC_NC }))
    {
      return;
    }
    // cas normal
    rowLicence = _dsLicences.lic_licence.Newlic_licenceRow();
    rowLicence.IL = p_oLicence.LIC_IL;
    rowLicence.VL = p_oLicence.LIC_VL;
    rowLicence.Cle_Produit = ClaLicenceManagerRoot.Construire_Cle_Produit(p_oLicence.LIC_IL, p_oLicence.LIC_VL);
    rowLicence.NC = p_oLicence.LIC_NC;
    rowLicence.CRCE = p_oLicence.LIC_CRCE;
    rowLicence.Description = p_oLicence.Description;
    rowLicence.Nb_Users_Perm = 0;
    rowLicence.Nb_Users_Temp = 0;
    rowLicence.DL_Date = p_oLicence.DL_Date;

    // Only part-1 keys count toward seats. Temporary and permanent seats are summed apart, e.g.
    // two temporary keys of 5 and 3 users give Nb_Users_Temp 8.
    foreach (ClaCleActivation w_oCA in p_oLicence.Dic_CA.Values)
    {
      if (w_oCA.Partie == 1)
      {
        if (w_oCA.Temporaire == true)
        {
          // temporaire
          rowLicence.Nb_Users_Temp += w_oCA.NU;
          // Each temporary key overwrites the date, so the last one in Dic_CA decides it.
          rowLicence.DL_Date = w_oCA.DL_Date; // du mm'e produit, la DL est la m'eme
        }
        else
        {
          // permanent
          rowLicence.Nb_Users_Perm += w_oCA.NU;
        }
      }
    }
    // No seats are counted as taken here, so the summaries read "0/total", e.g. "0/8".
    rowLicence.str_Users_Perm = "0/" + rowLicence.Nb_Users_Perm;
    rowLicence.str_Users_Temp = "0/" + rowLicence.Nb_Users_Temp;
    _dsLicences.lic_licence.Addlic_licenceRow(rowLicence);
  }
  #endregion


  #region "Validations"
  /// <summary>
  /// Extracts the configuration number from the key string; failure to extract it sets E#0853.
  /// </summary>
  private bool f_Chercher_Numero_Configuration(ref ClaLicenceNommee p_oLicence, string p_chaine_CA)
  {
    int w_NC = 0;
    if (ClaCleActivation.Extraire_Numero_Configuration(p_chaine_CA, ref w_NC) == false)
    {
      _Code_Erreur = "E#0853";
      return false;
    }

    // A licence without a configuration number (0) takes the key's number, truncated to a byte.
    if (p_oLicence.LIC_NC == 0)
    {
      p_oLicence.LIC_NC = (byte)w_NC;
    }
    else if ((byte)w_NC != p_oLicence.LIC_NC)
    {
      // A different number on an existing licence is rejected with E#0854.
      _Code_Erreur = "E#0854";
      return false;
    }
    return true;
  }
  /// <summary>
  /// A key with CRCE "0000" always passes. Otherwise the licence adopts the key's CRCE when it has
  /// none, or must match it. For example, a licence at "0000" given a key "A1B2" becomes "A1B2",
  /// and a later key "C3D4" fails with E#0855.
  /// </summary>
  private bool f_Chercher_CRCE(ref ClaLicenceNommee p_oLicence, ClaCleActivation p_oCA)
  {
    // Code de la version
    if (p_oCA.LIC_CRCE != "0000")
    {
      // An empty or "0000" licence CRCE is treated as unset.
      if (string.IsNullOrEmpty(p_oLicence.LIC_CRCE) || p_oLicence.LIC_CRCE == "0000")
      {
        p_oLicence.LIC_CRCE = p_oCA.LIC_CRCE;
      }
      else if (p_oCA.LIC_CRCE != p_oLicence.LIC_CRCE)
      {
        _Code_Erreur = "E#0855";
        return false;
      }
    }
    return true;
  }
  #endregion
}
}
