using System;
using System.IO;
using System.Text.RegularExpressions;

namespace CalreVo.Kernel
{
    /// <summary>
    /// Network (UNC) form of a path (frmConfigLicenceNommee). A UNC path is kept as it is; a path
    /// on a mounted network share is given as \\server\share\rest, as Windows does for a mapped
    /// drive (the monitor's frmConfig.vb, Chemin_Reseau_Mappe). Windows' WNetGetUniversalName and WMI are not
    /// to be had here: the mounted shares (SMB/CIFS) are read from the system's mount table.
    /// </summary>
    public class ClaFileSystemManager
    {
        private const string FICHIER_MONTAGES = "/proc/mounts";
        private static readonly string[] TYPES_PARTAGE = { "cifs", "smb3", "smbfs" };

        private string _ErrorMsg = "";

        /// <summary>
        /// Cause of the last failure of TryConvertToUNC when the mount table could not be read;
        /// empty when the path is simply not on a share.
        /// </summary>
        public string ErrorMsg
        {
            get { return _ErrorMsg; }
        }

        public bool TryConvertToUNC(string p_Chemin, ref string p_CheminUNC)
        {
            _ErrorMsg = "";
            if (p_Chemin.StartsWith(@"\\") || p_Chemin.StartsWith("//"))
            {
                p_CheminUNC = p_Chemin;
                return true;
            }
            try
            {
                string l_Chemin = Path.GetFullPath(p_Chemin);
                string l_PointMontage = null;
                string l_Partage = "";
                foreach (string l_Ligne in File.ReadAllLines(FICHIER_MONTAGES))
                {
                    // source point_de_montage type options ...
                    string[] l_Champs = l_Ligne.Split(' ');
                    if (l_Champs.Length < 3 || Array.IndexOf(TYPES_PARTAGE, l_Champs[2]) < 0)
                        continue;
                    string l_Point = f_Decoder(l_Champs[1]).TrimEnd('/');
                    // Le point de montage le plus profond contenant le chemin l'emporte
                    if ((l_Chemin == l_Point || l_Chemin.StartsWith(l_Point + "/"))
                        && (l_PointMontage == null || l_Point.Length > l_PointMontage.Length))
                    {
                        l_PointMontage = l_Point;
                        l_Partage = f_Decoder(l_Champs[0]);
                    }
                }
                if (l_PointMontage == null)
                    return false;
                p_CheminUNC = (l_Partage.TrimEnd('/') + l_Chemin.Substring(l_PointMontage.Length)).Replace('/', '\\');
                return true;
            }
            catch (Exception ex)
            {
                _ErrorMsg = ex.Message;
                return false;
            }
        }

        /// <summary>
        /// The mount table writes a space, tab, newline or backslash as \ and three octal digits.
        /// </summary>
        private static string f_Decoder(string p_Texte)
        {
            return Regex.Replace(p_Texte, @"\\([0-7]{3})", m => ((char)Convert.ToInt32(m.Groups[1].Value, 8)).ToString());
        }
    }
}
