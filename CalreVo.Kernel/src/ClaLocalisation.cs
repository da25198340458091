using System;

namespace CalreVo.Kernel
{
    /// <summary>
    /// Localised texts. No language resource ships with the kernel, so every text is its French
    /// default, with %1..%n replaced by the arguments and %/ by a line break. The user's language
    /// choice is kept in the user's global settings file.
    /// </summary>
    public class ClaLocalisation
    {
        private const string SECTION_LANGUE = "localisation";
        private const string KEY_LANGUE = "localisation.language";
        private const string LANGUE_DEFAUT = "fr";

        private string _Language = LANGUE_DEFAUT;

        public ClaLocalisation() : this("calrevo.kernel.renbetec")
        {
        }

        public ClaLocalisation(string p_Module)
        {
        }

        /// <summary>The two-letter lower-case code of the current language.</summary>
        public string Language
        {
            get { return _Language; }
        }

        /// <summary>Reads the language choice; false when the settings file was corrupt and has been recreated.</summary>
        public bool ReadLanguage()
        {
            var oXml = new claXmlIniManager();
            bool l_Lu;
            try
            {
                l_Lu = oXml.Load_UserFolderGlobal();
            }
            catch (Exception)
            {
                l_Lu = false;
                oXml.Init_UserFolderGlobal();
            }
            _Language = oXml.GetValue(SECTION_LANGUE, KEY_LANGUE, LANGUE_DEFAUT).ToLowerInvariant();
            if (!l_Lu)
            {
                oXml.SetValue(SECTION_LANGUE, KEY_LANGUE, _Language);
                oXml.Save();
            }
            return l_Lu;
        }

        public string GetText(int p_IdRes, string p_Key, string p_DefaultText, params string[] p_Args)
        {
            string l_Texte = p_DefaultText ?? "";
            if (p_Args != null)
            {
                // From the highest index down, so that %1 does not eat the start of %10.
                for (int i = p_Args.Length; i >= 1; i--)
                {
                    l_Texte = l_Texte.Replace("%" + i, p_Args[i - 1]);
                }
            }
            return l_Texte.Replace("%/", Environment.NewLine);
        }
    }
}
