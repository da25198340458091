using Microsoft.Win32;

namespace CalreVo.Kernel
{
    public class ClaRegistryManager
    {
        private string v_ProductPath;
        private ClaRegistryBase v_RegistryBase;
        private RegistryKey v_RegistryRoot;
        /// <summary>
        /// Settings live under Software\Volume Software\&lt;product name&gt;, so a change of
        /// Application.ProductName reads and writes a different key. The root starts as the current
        /// user's hive.
        /// </summary>
        public ClaRegistryManager()
        {
            // Mettre le chemin de notre application
            // The path of our application
            v_ProductPath = "Software\\Volume Software\\" + System.Windows.Forms.Application.ProductName;
            // Initialiser l'Objet d'accès global aux clés de registry
            // Initialize the global access object to registry keys
            v_RegistryBase = new ClaRegistryBase();
            // Racine de travail par défaut en base de registry : c'est la racine de l'utilisateur
            // Default working root in database registry : it's the use root
            v_RegistryRoot = Registry.CurrentUser;
        }
        #region "---------- PROPERTIES ----------"
        // <summary>
        // Travailler avec la racine Ordianteur
        // Work with the computer root
        // </summary>
        public bool LocalMachine
        {
            get
            {
                return (v_RegistryRoot == Registry.LocalMachine);
            }
            // True selects the machine hive, false the current user's hive. Read, Write and the
            // Delete methods use whichever root is set at call time.
            set
            {
                v_RegistryRoot = (RegistryKey)(Microsoft.VisualBasic.Interaction.IIf(value, Registry.LocalMachine, Registry.CurrentUser));
            }
        }

        #endregion
        #region "---------- FUNCTIONS ----------"
        // <summary>
        // Lire la valeur de la clé de registry
        // Read the registry key value
        // </summary>
        public string Read(ref string p_Key, ref string p_Name, ref string p_Defaut)
        {
            string v_ReturnStr = "";
            string v_Root = v_ProductPath;
            // An empty or blank key reads the value directly under the product path instead of
            // under a subkey.
            if (p_Key.Trim().Length > 0)
            {
                v_Root = v_Root + "\\" + p_Key;
            }
            try
            {
                // On sort la valeur
                // I have the value
                v_ReturnStr = v_RegistryBase.ReadValue(v_RegistryRoot, v_Root, p_Name, p_Defaut);
            }
            catch
            {
                // Any failure, including a missing key, yields the caller's default rather than an
                // exception.
                v_ReturnStr = p_Defaut;
            }

            return v_ReturnStr;
        }

        // <summary>
        // Lire les valeurs d'un tableau de la clé de registry
        // Read values of an array of the registry key
        // </summary>
        public string[,] ReadKey(ref string p_Key)
        {
            string[,] v_ReturnStr;

            try
            {
                var v_Root = v_ProductPath + "\\" + p_Key;
                // On sort les valeurs
                // I have the values
                v_ReturnStr = v_RegistryBase.ReadKey(v_RegistryRoot, v_Root);
            }
            catch
            {
                // On any failure the caller gets an empty 0 by 0 array, never null.
                v_ReturnStr = new string[0,0];
            }

            return v_ReturnStr;
        }

        // <summary>
        // Ecrire
        // Write
        // </summary>
        public bool Write(ref string p_Key, ref string p_Name, ref string p_Value)
        {
            string v_Root = v_ProductPath;

            if (p_Key.Trim().Length > 0)
            {
                v_Root = v_Root + "\\" + p_Key;
            }

            try
            {
                // On écrit
                // I write
                return v_RegistryBase.WriteValue(v_RegistryRoot, v_Root, p_Name, p_Value);
            }
            catch
            {
                // Failures surface only as false; the exception is discarded.
                return false;
            }

        }

        // <summary>
        // Supprimer une Valeur de clé
        // Delete a value of a key
        // </summary>
        public void Delete(ref string p_Key, ref string p_Name)
        {
            string v_Root = v_ProductPath;
            if (p_Key.Trim().Length > 0)
            {
                v_Root = v_Root + "\\" + p_Key;
            }

            try
            {
                // Any exception is swallowed, so the caller gets no sign that the delete failed.
                v_RegistryBase.DeleteValue(ref v_RegistryRoot, ref v_Root, ref p_Name);
            }
            catch
            {
            }
        }

        // <summary>
        // Supprimer une Clé
        // Delete a key
        // </summary>
        public void DeleteKey(ref string p_Key)
        {
            try
            {
                var v_Root = v_ProductPath + "\\" + p_Key;
                // As with Delete, any exception is swallowed.
                v_RegistryBase.DeleteKey(v_RegistryRoot, v_Root);
            }
            catch
            {
            }
        }

        #endregion
    }


}
