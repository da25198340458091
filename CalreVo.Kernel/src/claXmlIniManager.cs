using Microsoft.VisualBasic;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Security.Cryptography;
using System.Security.Cryptography.Xml;
using System.Text;
using System.Windows.Forms;
using System.Xml;

namespace CalreVo.Kernel
{
    /// <summary>
    /// Keeps settings in memory as &lt;sections&gt;&lt;section name&gt;&lt;item key value
    /// [value2]&gt;&lt;data name value/&gt;&lt;/item&gt;&lt;/section&gt;&lt;/sections&gt;, with all
    /// names in lower case. The file is closed after loading and written back only by Save or
    /// SaveTo.
    /// </summary>
    public class claXmlIniManager
    {
        private FileStream? _oFileStream;
        private XmlDocument _XmlDoc = null!;
        private bool _Initialized;

        private const string _NOM_SOCIETE = "Example Publisher";

        /// <summary>
        /// Suffixes appended to the caller's name: "Layout" gives "Layout.settings.xml".
        /// </summary>
        const string EXTENSION_XML = ".settings.xml";
        const string EXTENSION_XML_FILE = ".file.settings.xml";
        const string EXTENSION_XML_GLOBAL = ".global.settings.xml";

        private enum eXmlIniItemType
        {
            Keys,
            Values,
            KeysAndValues,
            Data
        }

        /// <summary>
        /// Section that lines read from an INI file are added to. It stays set from one line to the
        /// next until the next header.
        /// </summary>
        private XmlElement? _IniSection = null;

        private string _FilePath = "";
        /// <summary>
        /// Cached list of lowercase section names. It must match _XmlDoc, so it is rebuilt after
        /// every load, delete, rename and decryption, and appended to when a section is created.
        /// </summary>
        private ArrayList _Sections = new ArrayList();

        private string _Extension_XML = "";

        /// <summary>
        /// Ready for use at once with an empty structure, but with no FilePath, so SaveTo must be
        /// given a path.
        /// </summary>
        public claXmlIniManager()
        {
            // Initialize XmlDocument and sections arraylist Structure
            Initialiser();
        }

        // Constructeur : Vérifie l'existence du fichier, et le charge ou le crée selon le cas.
        public claXmlIniManager(string p_Filename, eXmlIniLocation p_Location)
        {
            // A null or blank name loads nothing: _XmlDoc stays null and _Initialized false, so
            // every guarded method throws until an Init_ or Load_ method is called. The same holds
            // for a location not listed below.
            if (p_Filename == null || string.IsNullOrEmpty(p_Filename.Trim()))
                return;

            switch (p_Location)
            {
                case eXmlIniLocation.ThisPath:
                    Load_ThisPath(p_Filename);
                    break;

                case eXmlIniLocation.ApplicationFolder:
                    Load_ApplicationFolder(p_Filename);
                    break;

                case eXmlIniLocation.UserFolder:
                    Load_UserFolder(p_Filename);
                    break;
            }
        }

        // Public read only properties
        public string FilePath
        {
            get { return _FilePath; }
        }

        public bool Initialized
        {
            get { return _Initialized; }
        }

        public ArrayList Sections
        {
            get { return _Sections; }
        }

        public XmlDocument XmlDoc
        {
            get { return _XmlDoc; }
        }

        /// <summary>
        /// Starts an empty structure and ignores any file already at the path; the next Save
        /// overwrites it.
        /// </summary>
        public void Init_ThisPath(string p_FilePath)
        {
            _Initialized = false;
            _FilePath = p_FilePath;

            // Crée une nouvelle structure vide
            f_LoadFile(true);
        }

        /// <summary>
        /// Returns false when an empty or unreadable file was replaced by an empty structure; see
        /// f_LoadFile.
        /// </summary>
        public bool Load_ThisPath(string p_FilePath)
        {
            _Initialized = false;
            _FilePath = p_FilePath;
            return f_LoadFile(false);
        }

        // CONFIGURATION UTILISATEUR
        public void Init_UserFolder(string p_FileName)
        {
            _Initialized = false;
            _Extension_XML = EXTENSION_XML;
            _FilePath = Path.Combine(Get_UserAppData_Path(), p_FileName + EXTENSION_XML);

            // Crée une nouvelle structure vide
            f_LoadFile(true);
        }
        public bool Load_UserFolder(string p_FileName)
        {
            _Initialized = false;
            _Extension_XML = EXTENSION_XML;
            _FilePath = Path.Combine(Get_UserAppData_Path(), p_FileName + EXTENSION_XML);
            return f_LoadFile(false);
        }
        /// <summary>
        /// Errors while deleting are ignored. _Initialized is left false, so the object needs an
        /// Init_ or Load_ call before further use.
        /// </summary>
        public void KillFile_UserFolder(string p_FileName)
        {
            _Initialized = false;
            _Extension_XML = EXTENSION_XML;
            _FilePath = Path.Combine(Get_UserAppData_Path(), p_FileName + EXTENSION_XML);
            if (File.Exists(_FilePath))
            {
                try
                {
                    File.Delete(_FilePath);
                }
                catch { }
            }
        }

        // CONFIGURATION UTILISATEUR (FILE)
        public void Init_UserFolderFile(string p_FileName)
        {
            _Initialized = false;
            _Extension_XML = EXTENSION_XML_FILE;
            _FilePath = Path.Combine(Get_UserAppData_Path(), p_FileName + EXTENSION_XML_FILE);

            // Crée une nouvelle structure vide
            f_LoadFile(true);
        }
        public bool Load_UserFolderFile(string p_FileName)
        {
            _Initialized = false;
            _Extension_XML = EXTENSION_XML_FILE;
            _FilePath = Path.Combine(Get_UserAppData_Path(), p_FileName + EXTENSION_XML_FILE);
            return f_LoadFile(false);
        }

        // CONFIGURATION GLOBALE
        public void Init_UserFolderGlobal()
        {
            _Initialized = false;
            _Extension_XML = EXTENSION_XML_GLOBAL;
            // The file is named after the product, not the caller:
            // "<ProductName>.global.settings.xml" in the user folder.
            _FilePath = Path.Combine(Get_UserAppData_Path(), Application.ProductName + EXTENSION_XML_GLOBAL);

            // Crée une nouvelle structure vide
            f_LoadFile(true);
        }
        public bool Load_UserFolderGlobal()
        {
            _Initialized = false;
            _Extension_XML = EXTENSION_XML_GLOBAL;
            _FilePath = Path.Combine(Get_UserAppData_Path(), Application.ProductName + EXTENSION_XML_GLOBAL);
            return f_LoadFile(false);
        }

        // COMMON FOLDER
        public bool Load_CommonFolder()
        {
            _Initialized = false;
            _Extension_XML = EXTENSION_XML;
            _FilePath = Path.Combine(Get_CommonAppData_Path(), Application.ProductName + EXTENSION_XML);
            return f_LoadFile(false);
        }

        // CONFIGURATION APPLICATION
        public bool Load_ApplicationFolder(string p_FileName)
        {
            _Initialized = false;
            // The name is used as given, with no settings suffix appended.
            _FilePath = Path.Combine(Application.StartupPath, p_FileName);
            return f_LoadFile(false);
        }

        /// <summary>
        /// Returns ApplicationData\&lt;publisher&gt;\&lt;product&gt;, creating the folder when Dir
        /// finds no directory there. Every call checks the disk.
        /// </summary>
        public static string Get_UserAppData_Path()
        {
            string l_StrTemp = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), _NOM_SOCIETE);
            l_StrTemp = Path.Combine(l_StrTemp, Application.ProductName);
            if (string.IsNullOrEmpty(FileSystem.Dir(l_StrTemp, FileAttribute.Directory)))
                FileSystem.MkDir(l_StrTemp);
            return l_StrTemp;
        }

        /// <summary>
        /// Stops at the publisher folder, without the product level.
        /// </summary>
        public static string Get_CommonAppData_Company_Path()
        {
            string l_StrTemp = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), _NOM_SOCIETE);
            if (string.IsNullOrEmpty(FileSystem.Dir(l_StrTemp, FileAttribute.Directory)))
                FileSystem.MkDir(l_StrTemp);
            return l_StrTemp;
        }

        public static string Get_CommonAppData_Path()
        {
            string l_StrTemp = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), _NOM_SOCIETE);
            l_StrTemp = Path.Combine(l_StrTemp, Application.ProductName);
            if (string.IsNullOrEmpty(FileSystem.Dir(l_StrTemp, FileAttribute.Directory)))
                FileSystem.MkDir(l_StrTemp);
            return l_StrTemp;
        }

        public void Save()
        {
            SaveTo(_FilePath);
        }

        public void SaveTo(string p_Path)
        {
            // Throws when no structure has been loaded or created, or when the last load failed.
            if (!_Initialized)
                throw new XmlIniManagerNotInitializedException();

            // Sauvegarde l'objet dans le fichier

            var fn = new FileInfo(p_Path);
            // Set only when a backup copy was actually made; it then governs deleting that copy.
            bool needReload = false;
            string temp_filePath = "";

            if (fn.Exists)
            {
                // if file exists, create a backup
                try
                {
                    temp_filePath = Path.Combine(Path.GetTempPath(), Path.GetFileName(p_Path) + "." + DateTimeTools.NowToFileNameString()) + ".backup";
                    fn.CopyTo(temp_filePath, true);
                    needReload = true;
                }
                catch { }

                // Overwrite existing file content
                _oFileStream = new FileStream(p_Path, FileMode.Open, FileAccess.Write, FileShare.None);
                _oFileStream.SetLength(0);
                _oFileStream.Flush();
                _oFileStream.Position = 0;
            }
            else
            {
                // File does not exist, create a new one
                _oFileStream = new FileStream(p_Path, FileMode.Create, FileAccess.Write, FileShare.None);
            }

            _XmlDoc.Save(_oFileStream);
            f_CloseFile();

            // if content overwrite has succeed-> remove backup file from Temp Folder

            if (needReload)
            {
                // remove backup file from Temp Folder
                try
                {
                    File.Delete(temp_filePath);
                }
                catch { } // this should work
            }
        }

        public void Initialiser()
        {
            // Initialise un nouvel objet File

            f_CloseFile();
            f_CreateXmlDoc();
            _FilePath = string.Empty;
            // The path is cleared, so Save has no target until a Load_ or Init_ method sets one.
            _Initialized = true;
        }

        public string Serialiser()
        {
            // Renvoie la représentation Xml de l'objet structuré en sections.
            // Utile pour un transfert Internet par exemple

            XmlWriter? oXmlWriter = null;
            XmlWriterSettings? oXmlSettings;
            StringBuilder sb = new StringBuilder();
            string string_data = "";

            try
            {
                oXmlSettings = new XmlWriterSettings();
                // The output carries no declaration; Deserialiser reads such a string back.
                oXmlSettings.OmitXmlDeclaration = true;
                oXmlSettings.Encoding = Encoding.UTF8;
                oXmlWriter = XmlWriter.Create(sb, oXmlSettings);
                _XmlDoc.Save(oXmlWriter);
                oXmlWriter!.Flush();
                string_data = sb.ToString();

                return string_data;
            }
            catch (Exception ex)
            {
                throw new Exception(ex.Message);
            }
            finally
            {
                try
                {
                    oXmlWriter!.Close();
                }
                catch { }
            }
        }

        public void Deserialiser(string p_string)
        {
            // Charge l'objet structuré en sections à partir de sa représentation Xml.

            MemoryStream? vXmlStream = null;

            _Initialized = false;
            _FilePath = string.Empty;
            f_CloseFile();

            _XmlDoc = new XmlDocument();
            try
            {
                vXmlStream = new MemoryStream(f_String_To_UTF8ByteArray(p_string));
                _XmlDoc.Load(vXmlStream);
                f_UpdateSections();
                _Initialized = true;
            }
            catch (Exception ex)
            {
                // On a bad string the object falls back to an empty, initialized structure before
                // rethrowing, so earlier contents are lost either way.
                Initialiser();
                throw new Exception(ex.Message);
            }
            finally
            {
                try
                {
                    vXmlStream!.Close();
                    vXmlStream.Dispose();
                }
                catch { }
            }
        }

        private string f_UTF8ByteArray_To_String(byte[] characters)
        {
            var encoding = new UTF8Encoding();
            string constructedString = encoding.GetString(characters);
            return constructedString;
        }

        private byte[] f_String_To_UTF8ByteArray(string pXmlString)
        {
            var encoding = new UTF8Encoding();
            var byteArray = encoding.GetBytes(pXmlString);
            return byteArray;
        }


        public void ImportIniFile(string p_IniFilePath)
        {
            // this sub load the content of an ini file in block format

            FileInfo fn;
            string l_LigneIni;
            TextReader? l_IniFile = null;

            // The document is rebuilt before reading, so a missing file still ends initialized and
            // empty. _FilePath keeps the INI path, so a later Save writes XML to that path.
            _Initialized = false;
            _FilePath = p_IniFilePath;
            f_CreateXmlDoc();
            _IniSection = null;

            try
            {
                fn = new FileInfo(p_IniFilePath);
                if (fn.Exists)
                {
                    l_IniFile = fn.OpenText();
                    l_LigneIni = l_IniFile.ReadLine();

                    while (l_LigneIni is not null)
                    {
                        f_ParseLineXml(l_LigneIni);
                        l_LigneIni = l_IniFile.ReadLine(); // Read next line
                    }
                    l_IniFile.Close();
                    l_IniFile = null;
                }
                _Initialized = true; // Ini file correctly Loaded
            }
            catch (Exception ex)
            {
                // On failure _Initialized stays false, so later calls throw until the object is
                // loaded again.
                if (l_IniFile is not null)
                    l_IniFile.Close();
                throw new Exception(ex.Message);
            }
        }

        public bool SetValue(string p_SectionName, string p_Key, string p_newValue)
        {
            if (!_Initialized)
                throw new XmlIniManagerNotInitializedException();

            // This sub writes a (String) value to the specified Section or if the key is not nothing, to the specified key
            // If the specified Section does not exists, the Section will be added
            // If the 3th param is nothing, the key will be removed.

            // Cherche la section spécifiée, la crée si elle n'existe pas
            XmlElement? l_XmlSection = f_GetOrCreateSection(p_SectionName);
            // Null only for a null or empty section name.
            if (l_XmlSection is null)
                return false;

            // Nom de la section uniquement
            if (p_Key is null)
                return true;

            // Nom de la section et de la clef

            // on va chercher la clef dans la section spécifiée
            XmlElement? l_XmlItem = f_GetItem(p_SectionName, p_Key);

            // An existing key is deleted when the new value is null and updated otherwise.
            if (l_XmlItem is not null)
            {
                // Si la clef existe dans la section spécifiée

                if (p_newValue is null)
                {
                    // Si newValue est nothing, on efface la clef
                    f_DeleteItem(p_SectionName, p_Key);
                }
                else
                {
                    // sinon on met a jour la clef
                    l_XmlItem.SetAttribute("value", p_newValue);
                }
            }
            else
            {
                // La clef n'existe pas, on va la creéer
                l_XmlItem = f_CreateItem(ref l_XmlSection, p_Key, p_newValue);
                // A null value for a key that does not exist creates nothing and returns false.
                return l_XmlItem is not null;
            }

            return true;
        }

        public bool SetTriplet(string p_SectionName, string p_key, string p_newValue1, string p_newValue2)
        {
            // When p_newValue1 is null, SetValue deletes the key, the lookup below finds nothing,
            // and the method returns false.
            if (SetValue(p_SectionName, p_key, p_newValue1))
            {
                var l_XmlItem = f_GetItem(p_SectionName, p_key);
                if (l_XmlItem is not null)
                {
                    // The second value lives in its own "value2" attribute beside "value";
                    // GetTriplet reads both.
                    l_XmlItem.SetAttribute("value2", p_newValue2);
                    return true;
                }
            }
            return false;
        }

        public bool SetValuesInSection(string p_SectionName, List<string> p_newValues)
        {
            // Set a list of Values in a specified section.
            // A new Section is created if it does not exist
            // All former content is removed

            XmlElement l_XmlSection;
            // Starts at -1 so the first item gets key "0": ["a","b"] becomes items 0=a and 1=b.
            int l_Count = -1;

            if (!_Initialized)
                throw new XmlIniManagerNotInitializedException();

            // Get/delete all the section from the Ini file if it exists
            f_DeleteSection(p_SectionName);

            // Recreate the section
            l_XmlSection = f_CreateSection(p_SectionName);

            // The section is recreated at the end of the document, so its position among sections
            // changes. It is null only for an empty name.
            if (l_XmlSection is null)
                return false;

            if (p_newValues.Count == 0)
                return true;

            // Set items in a unkknown order (id = count)
            foreach (string iValue in p_newValues)
            {
                l_Count++;
                // A null entry stops here with false. The items already written stay, and the old
                // content is already gone.
                if (f_CreateItem(ref l_XmlSection, l_Count.ToString(), iValue) is null)
                    return false;
            }

            return true;
        }

        public bool SetData(string p_SectionName, string p_KeyName, Dictionary<string, string> p_newData)
        {
            // Sets data(key(value)) to the specified key in the specified section
            // possibility to key multi data at one key
            // 
            // a New Section is created if it does not exist
            // Existing Key are Removed and then recreated

            if (!_Initialized)
                throw new XmlIniManagerNotInitializedException();

            // Cherche la section spécifiée, la crée si elle n'existe pas
            XmlElement? l_XmlSection = f_GetOrCreateSection(p_SectionName);
            if (l_XmlSection is null)
                return false;

            // Nom de la section uniquement
            if (p_KeyName is null)
                return true;

            // Nom de la section et de la clef

            // on va chercher la clef dans la section spécifiée
            XmlElement? l_XmlItem = f_GetItem(p_SectionName, p_KeyName);

            // The old item is removed and a new one appended, so the key moves to the end of its
            // section. With a null dictionary nothing is created and false is returned, and the
            // old item is already removed.
            if (l_XmlItem is not null)
            {
                // Si la clef existe dans la section spécifiée, ON LA SUPPRIME
                f_DeleteItem(p_SectionName, p_KeyName);
                return f_CreateItem(ref l_XmlSection, p_KeyName, p_newData) is not null;
            }
            else
            {
                // La clef n'existe pas, on va la creéer
                return f_CreateItem(ref l_XmlSection, p_KeyName, p_newData) is not null;
            }
        }

        /// <summary>
        /// Each ArrayList entry must be a Dictionary&lt;string, string&gt;. Any other type throws
        /// InvalidCastException in the loop after the section has been cleared.
        /// </summary>
        public bool SetDataInSection(string p_SectionName, ArrayList p_newDataList)
        {
            XmlElement l_XmlSection;
            int l_Count = -1;

            if (!_Initialized)
                throw new XmlIniManagerNotInitializedException();

            // Get/delete all the section from the Ini file if it exists
            f_DeleteSection(p_SectionName);

            // Recreate the section
            l_XmlSection = f_CreateSection(p_SectionName);

            if (l_XmlSection is null)
                return false;

            if (p_newDataList.Count == 0)
                return true;

            // Set items in a unkknown order (id = count)
            foreach (Dictionary<string, string> iData in p_newDataList)
            {
                l_Count++;
                if (f_CreateItem(ref l_XmlSection, l_Count.ToString(), iData) is null)
                    return false;
            }

            return true;
        }

        /// <summary>
        /// As in the ArrayList overload, the section is emptied and each dictionary becomes an item
        /// keyed "0", "1", ... in list order.
        /// </summary>
        public bool SetDataInSection(string p_SectionName, List<Dictionary<string, string>> p_newDataList)
        {
            XmlElement l_XmlSection;
            int l_Count = -1;

            if (!_Initialized)
                throw new XmlIniManagerNotInitializedException();

            // Get/delete all the section from the Ini file if it exists
            f_DeleteSection(p_SectionName);

            // Recreate the section
            l_XmlSection = f_CreateSection(p_SectionName);
            if (l_XmlSection is null)
                return false;

            if (p_newDataList.Count == 0)
                return true;

            // Set items in a unkknown order (id = count)
            foreach (Dictionary<string, string> iData in p_newDataList)
            {
                l_Count++;
                if (f_CreateItem(ref l_XmlSection, l_Count.ToString(), iData) is null)
                    return false;
            }

            return true;
        }

        public bool KeyExists(string p_SectionName, string p_KeyName)
        {
            if (!_Initialized)
                throw new XmlIniManagerNotInitializedException();

            // Also false for a missing section or an empty key name.
            var l_Item = f_GetItem(p_SectionName, p_KeyName);
            if (l_Item is not null)
                return true;
            return false;
        }

        public string GetValue(string p_SectionName, string p_KeyName, string p_DefaultValue = "")
        {
            if (!_Initialized)
                throw new XmlIniManagerNotInitializedException();

            // This sub read a value (string), from the specified Section and key, 
            // or returns the default value if the specified key does not exists

            XmlNode? l_Item = f_GetItem(p_SectionName, p_KeyName);

            // The default is returned when the section, the key or its value attribute is missing.
            return f_GetAttribute(l_Item, "value", p_DefaultValue);
        }

        public string[] GetTriplet(string p_SectionName, string p_KeyName, string[] p_DefaultValue)
        {
            // This sub read a value (string), from the specified Section and key, 
            // or returns the default value if the specified key does not exists

            string[] resultArray = new string[] { "", "" };

            if (!_Initialized)
                throw new XmlIniManagerNotInitializedException();
            // A default array whose length is not two is not used. The result is then {"", ""},
            // without any lookup.
            if (p_DefaultValue.Length != 2)
                return resultArray;

            XmlNode? l_Item = f_GetItem(p_SectionName, p_KeyName);

            resultArray[0] = f_GetAttribute(l_Item, "value", p_DefaultValue[0]);
            resultArray[1] = f_GetAttribute(l_Item, "value2", p_DefaultValue[1]);
            return resultArray;
        }

        public string[] GetTriplet(string p_SectionName, string p_KeyName)
        {
            return GetTriplet(p_SectionName, p_KeyName, new string[] { "", "" });
        }

        public Dictionary<string, string> GetData(string p_SectionName, string p_KeyName)
        {
            if (!_Initialized)
                throw new XmlIniManagerNotInitializedException();

            XmlNode? l_Item = f_GetItem(p_SectionName, p_KeyName);

            if (l_Item is not null)
                return f_GetDataList(l_Item);
            else
                return new Dictionary<string, string>();
        }

        public string GetItemAttribute(string p_SectionName, string p_KeyName, string p_AttributeName)
        {
            // Return Attribute in item: usefull to get info item from getitemsinsection

            if (!_Initialized)
                throw new XmlIniManagerNotInitializedException();

            XmlNode? l_Item = f_GetItem(p_SectionName, p_KeyName);
            if (l_Item is not null)
                return f_GetAttribute(l_Item, p_AttributeName, "");

            return "";
        }

        public string GetDataAttribute(string p_SectionName, string p_KeyName, string p_DataName, string p_AttributeName)
        {
            // Return Attribute in data: usefull to get value from the data item
            if (!_Initialized)
                throw new XmlIniManagerNotInitializedException();

            XmlNode? l_Item = f_GetItem(p_SectionName, p_KeyName);
            if (l_Item is not null)
            {
                XmlNode? l_DataItem = f_GetData(l_Item, p_DataName);
                if (l_DataItem is not null)
                    return f_GetAttribute(l_DataItem, p_AttributeName, "");

                return "";
            }

            return "";
        }


        public ArrayList GetKeysInSection(string p_SectionName)
        {
            if (!_Initialized)
                throw new XmlIniManagerNotInitializedException();
            return f_GetItemsInSection(p_SectionName, eXmlIniItemType.Keys);
        }

        public ArrayList GetValuesInSection(string p_SectionName)
        {
            if (!_Initialized)
                throw new XmlIniManagerNotInitializedException();
            return f_GetItemsInSection(p_SectionName, eXmlIniItemType.Values);
        }

        public ArrayList GetItemsInSection(string p_SectionName)
        {
            if (!_Initialized)
                throw new XmlIniManagerNotInitializedException();
            return f_GetItemsInSection(p_SectionName, eXmlIniItemType.KeysAndValues);
        }

        public Dictionary<string, string> GetDictionaryOfItemsInSection(string p_SectionName)
        {
            if (!_Initialized)
                throw new XmlIniManagerNotInitializedException();
            return f_GetItemsInSection_AsDictionary(p_SectionName);
        }

        public ArrayList GetDataInSection(string p_SectionName)
        {
            if (!_Initialized)
                throw new XmlIniManagerNotInitializedException();
            return f_GetItemsInSection(p_SectionName, eXmlIniItemType.Data);
        }


        public bool RenameSection(string p_oldSection, string p_newSection)
        {
            if (!_Initialized)
                throw new XmlIniManagerNotInitializedException();

            // This Function rename a Section if the new Section name is already exists then it returns false

            if (p_newSection is not null && !string.IsNullOrEmpty(p_newSection))
            {
                // The check uses the cached lowercase list, so a case variant of an existing name,
                // or the old name itself, makes this return false.
                if (_Sections.Contains(f_SetNameCase(p_newSection)))
                    return false;
                XmlElement? l_XmlSection = f_GetSection(p_oldSection);
                if (l_XmlSection is not null)
                {
                    // Only the name attribute changes; the items stay in place.
                    l_XmlSection.SetAttribute("name", f_SetNameCase(p_newSection));
                    f_UpdateSections();
                    return true;
                }
            }
            return false;
        }

        public void DeleteSection(string p_SectionName)
        {
            if (!_Initialized)
                throw new XmlIniManagerNotInitializedException();
            // Deletes the specified Section
            f_DeleteSection(p_SectionName);
        }

        public void DeleteKey(string p_SectionName, string p_KeyName)
        {
            if (!_Initialized)
                throw new XmlIniManagerNotInitializedException();

            // Deletes the specified Key
            f_DeleteItem(p_SectionName, p_KeyName);
        }

        public override string ToString()
        {
            // Renvoie la représentation Xml de l'objet structuré en sections.
            // Utile pour un transfert Internet par exemple

            if (!Initialized)
                return "";

            StringBuilder sb = new StringBuilder();
            StringWriter sw = new StringWriter(sb);
            XmlTextWriter oXmlWriter = new XmlTextWriter(sw);
            oXmlWriter.Indentation = 3;
            // Three spaces per level. WriteContentTo also writes the XML declaration, unlike
            // Serialiser.
            oXmlWriter.Formatting = Formatting.Indented;

            _XmlDoc.WriteContentTo(oXmlWriter);

            oXmlWriter.Close();
            sw.Close();

            return sb.ToString();
        }

        public void EncrypteSection(string p_SectionName, TripleDESCryptoServiceProvider p_TDES_SP)
        {
            if (!_Initialized)
                throw new XmlIniManagerNotInitializedException();

            byte[] encryptedElement;
            EncryptedData encryptedData;

            // Encrypt it
            XmlElement? l_SectionElement = f_GetSection(p_SectionName);
            if (l_SectionElement is not null)
            {
                EncryptedXml eXml = new EncryptedXml(_XmlDoc);

                // Passing false encrypts the whole section element, name attribute included. The
                // section can then no longer be found by name until DecrypteDoc restores it.
                encryptedElement = eXml.EncryptData(l_SectionElement, p_TDES_SP, false);
                encryptedData = new EncryptedData();
                encryptedData.CipherData = new CipherData();
                encryptedData.CipherData.CipherValue = encryptedElement;

                // With false, the section element itself is replaced by the EncryptedData element,
                // not only its content.
                EncryptedXml.ReplaceElement(l_SectionElement, encryptedData, false);
            }
        }

        // DECRYPTES ALL ENCRYPTED SECTIONS
        public void DecrypteDoc(TripleDESCryptoServiceProvider p_TDES_SP)
        {
            var listEncryptedData = _XmlDoc.GetElementsByTagName("EncryptedData");

            // GetElementsByTagName returns a live list. Each ReplaceData below removes the first
            // EncryptedData element from it, so the loop ends once none are left.
            while (listEncryptedData.Count > 0)
            {
                byte[] decryptedElement;
                var desEncryptedData = new EncryptedData();

                desEncryptedData.LoadXml((XmlElement)listEncryptedData[0]);

                // Decrypt the element using the symmetric key.
                var edXml = new EncryptedXml();
                // EncrypteSection stores only the cipher value, with no type or method. Both must
                // therefore be set here, to whole element and TripleDES, before decrypting. The
                // provider must hold the key used to encrypt.
                desEncryptedData.Type = "http://www.w3.org/2001/04/xmlenc#Element";
                desEncryptedData.EncryptionMethod = new EncryptionMethod(EncryptedXml.XmlEncTripleDESUrl);
                decryptedElement = edXml.DecryptData(desEncryptedData, p_TDES_SP);

                edXml.ReplaceData((XmlElement)listEncryptedData[0], decryptedElement);
            }

            f_UpdateSections();
        }

        private bool f_LoadFile(bool p_NewFile)
        {
            // Load the file in the oFileStream then into the XmlDoc
            // Create new structure if the p_NewFile = true <FORCED CREATION>
            // if the file is empty or has an invalid Xml structure, then create a new one.
            // returns false if an empty or invalid file was replaced by a new structure, otherwise true

            f_CloseFile();
            if (p_NewFile)
            {
                f_CreateXmlDoc();
                _Initialized = true;
                return true;
            }

            // A missing file is not created here; it appears on the first Save.
            if (!File.Exists(_FilePath))
            {
                f_CreateXmlDoc();
                _Initialized = true;
                return true;
            }

            // An empty file is replaced by a new structure in memory and reported with false. The
            // file itself changes only on Save.
            if (new FileInfo(_FilePath).Length == 0)
            {
                f_LoadFile(true);
                return false;
            }

            // Open the existing file
            _XmlDoc = new XmlDocument();
            try
            {
                _oFileStream = new FileStream(_FilePath, FileMode.Open, FileAccess.Read, FileShare.Read);
                _XmlDoc.Load(_oFileStream);
                f_CloseFile();
                f_UpdateSections();
                _Initialized = true;
            }
            catch (Exception ex)
            {
                // if file is already open and Excel template -> no sucess, because not xml conforme
                f_CloseFile();

                using var fileReader = new StreamReader(_FilePath);
                string stringData = fileReader.ReadToEnd();
                // Lowercased and stripped of leading blanks so the test below ignores case and
                // indentation.
                stringData = stringData.ToLower().TrimStart();
                fileReader.Close();
                fileReader.Dispose();

                // A file that fails to parse but looks like a settings document (an XML
                // declaration and <sections>) is not replaced. The error is rethrown, _Initialized
                // stays false, and the file on disk is left as it is. Anything else is replaced by
                // an empty structure in memory.
                if (!string.IsNullOrWhiteSpace(stringData) && stringData.StartsWith("<?xml") && stringData.Contains("<sections>"))
                {
                    // throw error
                    throw new Exception(ex.Message);
                }
                else
                {
                    f_LoadFile(true);
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Close and Dispose errors are swallowed so this can run from any state, including after a
        /// failed load.
        /// </summary>
        private void f_CloseFile()
        {
            if (_oFileStream is null)
                return;
            try
            {
                _oFileStream.Close();
            }
            catch { }
            try
            {
                _oFileStream.Dispose();
            }
            catch { }
            _oFileStream = null;
        }

        private void f_CreateXmlDoc()
        {
            // Construct the basic Xml structure, and clean up the arraylist

            _XmlDoc = new XmlDocument();
            // Every structure starts with a <sections> root; f_UpdateSections and the recognition
            // test in f_LoadFile both rely on that name.
            _XmlDoc.LoadXml("<?xml version=\"1.0\" encoding=\"UTF-8\"?>" + "<sections>" + "</sections>");
            _Sections = new ArrayList();
        }

        /// <summary>
        /// Always appends a new section, even when one of that name exists. Callers that must not
        /// duplicate use f_GetOrCreateSection. Returns null for a null or empty name.
        /// </summary>
        private XmlElement f_CreateSection(string p_SectionName)
        {
            // returns a new section
            if (p_SectionName is not null && !string.IsNullOrEmpty(p_SectionName))
            {
                p_SectionName = f_SetNameCase(p_SectionName);
                try
                {
                    // Add a new section
                    XmlElement l_XmlNewSection = _XmlDoc.CreateElement("section");
                    XmlAttribute l_XmlSectionAttribute = _XmlDoc.CreateAttribute("name");
                    l_XmlSectionAttribute.Value = f_SetNameCase(p_SectionName);
                    l_XmlNewSection.Attributes.SetNamedItem(l_XmlSectionAttribute);
                    _XmlDoc.DocumentElement.AppendChild(l_XmlNewSection);
                    // The name is added here so _Sections stays in step without rescanning the
                    // document.
                    _Sections.Add(l_XmlSectionAttribute.Value);
                    return l_XmlNewSection;
                }
                catch (Exception ex)
                {
                    throw new Exception("Creating Section " + p_SectionName, ex);
                }
            }
            return null;
        }

        private XmlElement? f_CreateItem(ref XmlElement p_XmlSection, string p_KeyName, string p_newValue)
        {
            // returns a new item appended to the section
            if (!string.IsNullOrEmpty(p_KeyName) && p_newValue is not null)
            {
                XmlElement l_XmlNewItem = _XmlDoc.CreateElement("item");
                // add the key and value
                l_XmlNewItem.SetAttribute("key", f_SetNameCase(p_KeyName));
                l_XmlNewItem.SetAttribute("value", p_newValue);
                // add the new created Item at the end of the specified Section
                p_XmlSection.AppendChild(l_XmlNewItem);
                return l_XmlNewItem;
            }
            else
            {
                return null;
            }
        }

        private XmlElement? f_CreateItem(ref XmlElement p_XmlSection, string p_KeyName, Dictionary<string, string> p_newData)
        {
            // returns a new item appended to the section, with its data elements
            if (!string.IsNullOrEmpty(p_KeyName) && p_newData is not null)
            {
                XmlElement iXmlNewItem = _XmlDoc.CreateElement("item");
                iXmlNewItem.SetAttribute("key", f_SetNameCase(p_KeyName));
                // Data items carry an empty value attribute, so GetValue on them returns "" rather
                // than the default.
                iXmlNewItem.SetAttribute("value", "");
                p_XmlSection.AppendChild(iXmlNewItem);

                foreach (var iData in p_newData)
                {
                    f_CreateData(ref iXmlNewItem, iData.Key, iData.Value);
                }
                return iXmlNewItem;
            }
            else
            {
                return null;
            }
        }

        private XmlElement? f_CreateData(ref XmlElement p_XmlItem, string p_KeyName, string p_newData)
        {
            // returns a new data element appended to the item
            if (!string.IsNullOrEmpty(p_KeyName) && p_newData is not null)
            {
                XmlElement iXmlData = _XmlDoc.CreateElement("data");
                iXmlData.SetAttribute("name", f_SetNameCase(p_KeyName));
                iXmlData.SetAttribute("value", p_newData);
                p_XmlItem.AppendChild(iXmlData);
                return iXmlData;
            }
            else
            {
                return null;
            }
        }

        // NE PAS CONFONDRE LES DEUX : CREER SI NON EXISTANT ET CREER
        private XmlElement? f_GetOrCreateSection(string p_SectionName)
        {
            XmlElement? l_XmlSection = f_GetSection(p_SectionName);
            if (l_XmlSection is not null)
            {
                // Si la section existe, on la renvoie
                return l_XmlSection;
            }
            else
            {
                // Si la section n'existe pas, on la crée
                return f_CreateSection(p_SectionName);
            }
        }

        private XmlElement? f_GetSection(string p_SectionName)
        {
            if (p_SectionName is not null && !string.IsNullOrEmpty(p_SectionName))
            {
                p_SectionName = f_SetNameCase(p_SectionName);
                // "//section" searches the whole document. When two sections share a name, the
                // first in document order is used.
                return (XmlElement)_XmlDoc.SelectSingleNode("//section[@name=" + f_XPathLiteral(p_SectionName) + "]");
            }
            return null;
        }

        private XmlElement? f_GetItem(string p_SectionName, string p_KeyName)
        {
            if (p_KeyName is not null && !string.IsNullOrEmpty(p_KeyName))
            {
                p_KeyName = f_SetNameCase(p_KeyName);
                XmlElement? l_XmlSection = f_GetSection(p_SectionName);
                if (l_XmlSection is not null)
                {
                    // Only direct item children of the section are searched.
                    return (XmlElement)l_XmlSection.SelectSingleNode("item[@key=" + f_XPathLiteral(p_KeyName) + "]");
                }
            }

            // Si on n'a pas trouvé elle section, ou que la clef est nulle
            return null;
        }

        private static string f_XPathLiteral(string p_Value)
        {
            // Builds an XPath string literal, whatever quotes the value holds
            if (!p_Value.Contains("'"))
                return "'" + p_Value + "'";
            if (!p_Value.Contains("\""))
                return "\"" + p_Value + "\"";
            // When the value holds both kinds of quote, each ' is split out as its own "'" piece.
            // Example: a'b"c becomes concat('a',"'",'b"c').
            return "concat('" + p_Value.Replace("'", "',\"'\",'") + "')";
        }

        private void f_DeleteSection(string p_SectionName)
        {
            // Look for the Section and delete it
            if (f_GetSection(p_SectionName) is XmlElement l_XmlSection)
            {
                // Only the first section of that name is removed; _Sections is then rebuilt.
                l_XmlSection.ParentNode!.RemoveChild(l_XmlSection);
                f_UpdateSections();
            }
        }

        private void f_DeleteItem(string p_SectionName, string p_KeyName)
        {
            // Look for the Section and Item then delete the Item
            var l_XmlSection = f_GetSection(p_SectionName);
            if (l_XmlSection is not null)
            {
                // Only the first item with that key is removed.
                var xmlItem = f_GetItem(p_SectionName, p_KeyName);
                if (xmlItem is not null)
                    l_XmlSection.RemoveChild(xmlItem);
            }
        }

        private ArrayList f_GetItemsInSection(string p_SectionName, eXmlIniItemType itemType)
        {
            XmlNode? l_XmlSection = f_GetSection(p_SectionName);
            XmlNodeList l_XmlItemNodeList;
            ArrayList resultList = new ArrayList();

            if (l_XmlSection is null)
                return resultList;

            // Items are returned in document order.
            l_XmlItemNodeList = l_XmlSection.SelectNodes("item")!;

            if (l_XmlItemNodeList.Count > 0)
            {
                foreach (XmlNode? l_Item in l_XmlItemNodeList)
                {
                    switch (itemType)
                    {
                        case eXmlIniItemType.Keys:
                            resultList.Add(l_Item!.Attributes!.GetNamedItem("key")!.Value);
                            break;

                        case eXmlIniItemType.Values:
                            resultList.Add(l_Item!.Attributes!.GetNamedItem("value")!.Value);
                            break;

                        case eXmlIniItemType.KeysAndValues:
                            // Entries look like "width=800".
                            resultList.Add(l_Item!.Attributes!.GetNamedItem("key")!.Value + "=" + l_Item.Attributes.GetNamedItem("value")!.Value);
                            break;

                        case eXmlIniItemType.Data:
                            // récupération des données dans un MAP(Key/Values)
                            resultList.Add(f_GetDataList(l_Item));
                            break;
                    }
                }
            }
            return resultList;
        }

        /// <summary>
        /// Récupère une section
        /// Récupère les items fils de cette section
        /// </summary>
        private Dictionary<string, string> f_GetItemsInSection_AsDictionary(string p_SectionName)
        {
            // Récupération d'un section
            XmlNode? l_XmlSection = f_GetSection(p_SectionName);
            XmlNodeList l_XmlItemNodeList;
            var resultDictionary = new Dictionary<string, string>();
            if (l_XmlSection is null)
                return resultDictionary;

            // Récupération des items dans XmlItemNodeList
            l_XmlItemNodeList = l_XmlSection.SelectNodes("item")!;

            if (l_XmlItemNodeList.Count > 0)
            {
                foreach (XmlNode? l_Item in l_XmlItemNodeList)
                {
                    // Dictionary.Add throws on a repeated key, so two items with the same key in
                    // one section make this call fail. Every item must also carry key and value
                    // attributes.
                    resultDictionary.Add(l_Item!.Attributes!.GetNamedItem("key")!.Value, l_Item.Attributes.GetNamedItem("value")!.Value);
                }
            }

            return resultDictionary;
        }

        private Dictionary<string, string> f_GetDataList(XmlNode? p_NodeItem)
        {
            XmlNodeList l_DataList;
            var resultDictionary = new Dictionary<string, string>();
            if (p_NodeItem is null)
                return resultDictionary;
            l_DataList = p_NodeItem.SelectNodes("data")!;

            if (l_DataList.Count > 0)
            {
                foreach (XmlNode? iData in l_DataList)
                {
                    // Same rule for data elements: names must be unique within an item, and each
                    // needs name and value attributes.
                    resultDictionary.Add(iData!.Attributes!.GetNamedItem("name")!.Value, iData.Attributes.GetNamedItem("value")!.Value);
                }
            }
            return resultDictionary;
        }

        private XmlElement? f_GetData(XmlNode? p_NodeItem, string p_DataName)
        {
            // si pas d'item -> nothing
            // si pas de nom associé -> nothing
            if (p_NodeItem is null || string.IsNullOrEmpty(p_DataName))
                return null;

            p_DataName = f_SetNameCase(p_DataName);
            // Only direct data children of the item are searched, by lowercased name.
            return (XmlElement)p_NodeItem.SelectSingleNode("data[@name=" + f_XPathLiteral(p_DataName) + "]");
        }

        private string f_GetAttribute(XmlNode? p_Node, string p_AttributeName, string p_DefaultValue)
        {
            // Get an Attribute

            if (p_Node is null)
                return p_DefaultValue;

            // A missing attribute gives the default, while a present but empty one gives "".
            XmlAttribute l_XmlAttribut = (XmlAttribute)p_Node.Attributes!.GetNamedItem(p_AttributeName);

            if (l_XmlAttribut is null)
                return p_DefaultValue;

            return l_XmlAttribut.Value;
        }

        private void f_UpdateSections()
        {
            // Update the Arraylist that contains all the Sections

            _Sections = new ArrayList();
            XmlNodeList l_XmlNodeList;
            // Only sections directly under the root are listed, while lookups by name search at
            // any depth.
            l_XmlNodeList = _XmlDoc.SelectNodes("sections/section")!;
            foreach (XmlElement l_Node in l_XmlNodeList)
            {
                _Sections.Add(l_Node.GetAttribute("name"));
            }
        }

        /// <summary>
        /// All section, key and data names are stored and searched in lower case, which makes
        /// lookups case-insensitive. Values keep their case. ToLower uses the current culture.
        /// </summary>
        private string f_SetNameCase(string p_Name)
        {
            // Converts the case of the section and key names
            return p_Name.ToLower();
        }

        private void f_ParseLineXml(string w_LigneIni)
        {
            // Analyse une ligne du fichier Ini

            string l_key_and_value;
            int l_CharPosition;

            w_LigneIni = w_LigneIni.TrimStart();

            if (w_LigneIni.Length == 0)
                return;

            // A line starting with '[' is a section header. Only leading blanks were trimmed, so
            // anything after the closing ']' stays in the name: "[Main] " gives "main] ".
            if (string.CompareOrdinal(w_LigneIni.Substring(0, 1) ?? "", "[") == 0)
            {
                // sections and keys
                w_LigneIni = w_LigneIni.TrimStart('[');
                w_LigneIni = w_LigneIni.TrimEnd(']');
                // A repeated header creates a second section of the same name. "[]" yields null,
                // so the following items are dropped until the next header.
                _IniSection = f_CreateSection(w_LigneIni);
                return;
            }

            // item/keys and values
            string l_key;
            string l_Value;
            XmlElement l_XmlItem;
            XmlAttribute l_XmlAttribute;
            // The line is split at the first '=', so the value may itself hold '='. Example: "Path
            // = a=b" gives key "path" and value "a=b".
            l_CharPosition = w_LigneIni.IndexOf("=");
            if (l_CharPosition == -1)
            {
                // A line without '=' becomes a key with an empty value.
                l_key = w_LigneIni;
                l_Value = "";
            }
            else
            {
                // A line starting with '=' has no key and is skipped.
                if (l_CharPosition == 0)
                    return;
                if (l_CharPosition == (w_LigneIni.Length - 1))
                {
                    l_key = w_LigneIni.Substring(0, l_CharPosition).TrimEnd();
                    l_Value = "";
                }
                else
                {
                    l_key = w_LigneIni.Substring(0, l_CharPosition).TrimEnd();
                    l_Value = w_LigneIni.Substring(l_CharPosition + 1).TrimStart();
                }
            }

            // Lines before the first header have no section and are dropped. Items are appended as
            // read, so a repeated key gives a second item instead of replacing the first.
            if (_IniSection is not null)
            {
                l_XmlItem = _XmlDoc.CreateElement("item");
                l_XmlAttribute = _XmlDoc.CreateAttribute("key");
                l_XmlAttribute.Value = f_SetNameCase(l_key);
                l_XmlItem.Attributes.SetNamedItem(l_XmlAttribute);
                l_XmlAttribute = _XmlDoc.CreateAttribute("value");
                l_XmlAttribute.Value = l_Value;
                l_XmlItem.Attributes.SetNamedItem(l_XmlAttribute);
                _IniSection.AppendChild(l_XmlItem);
                return;
            }
        }
    }
}
