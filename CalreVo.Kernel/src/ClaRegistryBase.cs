/*
 * Wraps Microsoft.Win32 registry calls so that callers get a default value, an empty array or a
 * bool instead of handling null keys. Each method opens its key from a root and a subkey path, and
 * disposes of it before returning.
 */
using System;
using Microsoft.Win32;

namespace CalreVo.Kernel
{
    /// <summary>Raw registry access; a missing key or value never throws on reading.</summary>
    public class ClaRegistryBase
    {
        /// <summary>The value as text (a DWORD in decimal); an empty name reads the key's default value.</summary>
        public string ReadValue(RegistryKey p_Root, string p_SubKey, string p_Name, string p_Defaut)
        {
            // Any exception, including one from a null root, becomes p_Defaut, so a failed read
            // looks the same as an absent value.
            try
            {
                using (RegistryKey l_Key = p_Root.OpenSubKey(p_SubKey))
                {
                    // OpenSubKey gives null for a missing key, and the null-conditional then
                    // yields null, which leads to the default.
                    object l_Value = l_Key?.GetValue(p_Name);
                    return l_Value == null ? p_Defaut : Convert.ToString(l_Value);
                }
            }
            catch (Exception)
            {
                return p_Defaut;
            }
        }

        /// <summary>One row per value of the key: [i,0] name, [i,1] data; no row when the key is missing.</summary>
        public string[,] ReadKey(RegistryKey p_Root, string p_SubKey)
        {
            // Unlike ReadValue, this method has no catch, so exceptions from opening the key reach
            // the caller.
            using (RegistryKey l_Key = p_Root.OpenSubKey(p_SubKey))
            {
                // The empty array keeps its two columns, so GetUpperBound(0) is -1 while
                // GetUpperBound(1) is still 1, and callers test these bounds.
                if (l_Key == null)
                    return new string[0, 2];
                string[] l_Names = l_Key.GetValueNames();
                var l_Result = new string[l_Names.Length, 2];
                for (int i = 0; i < l_Names.Length; i++)
                {
                    l_Result[i, 0] = l_Names[i];
                    l_Result[i, 1] = Convert.ToString(l_Key.GetValue(l_Names[i]));
                }
                return l_Result;
            }
        }

        public string[] GetSubKeys(RegistryKey p_Root, string p_SubKey)
        {
            using (RegistryKey l_Key = p_Root.OpenSubKey(p_SubKey))
            {
                return l_Key == null ? new string[0] : l_Key.GetSubKeyNames();
            }
        }

        public bool WriteValue(RegistryKey p_Root, string p_SubKey, string p_Name, string p_Value)
        {
            try
            {
                // CreateSubKey opens the key for writing and creates any missing part of the path.
                using (RegistryKey l_Key = p_Root.CreateSubKey(p_SubKey))
                {
                    l_Key.SetValue(p_Name, p_Value);
                }
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        public bool DeleteValue(ref RegistryKey p_Root, ref string p_SubKey, ref string p_Name)
        {
            try
            {
                using (RegistryKey l_Key = p_Root.OpenSubKey(p_SubKey, true))
                {
                    if (l_Key == null)
                        return false;
                    // Because throwOnMissingValue is false, an absent value is not an error, so
                    // true comes back whether or not anything was deleted.
                    l_Key.DeleteValue(p_Name, false);
                }
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        public void DeleteKey(RegistryKey p_Root, string p_SubKey)
        {
            // The subkey and everything under it are removed. A missing subkey is ignored, but
            // other failures are not caught.
            p_Root.DeleteSubKeyTree(p_SubKey, false);
        }
    }
}
