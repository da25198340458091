using System;
using System.IO;
using System.Text;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.VisualBasic.FileIO;
using CalreVo.Kernel.My;
namespace CalreVo.Kernel
{
    public class FileTools
    {

        /// <summary>
    /// Open a file and determins the encoding of the file so that it can be read correctly.
    /// http://www.bigbold.com/snippets/posts/show/1158
    /// Encoding Detection :
    /// https://msdn.microsoft.com/en-us/library/system.io.streamreader%28v=vs.100%29.aspx
    /// </summary>
        public static StreamReader OpenEncodedTextFileReader(string p_FileName)
        {
            return MyProject.Computer.FileSystem.OpenTextFileReader(p_FileName, GetFileEncoding(p_FileName));
        }

        /// <summary>
    /// Determins the encoding of the file without loading all the file in memory.
    /// http://www.bigbold.com/snippets/posts/show/1158
    /// Encoding Detection :
    /// https://msdn.microsoft.com/en-us/library/system.io.streamreader%28v=vs.100%29.aspx
    /// 
    /// Equivalent C#
    /// https://stackoverflow.com/questions/494258/how-do-i-find-out-what-type-of-text-encoding-a-file-has
    /// 
    /// Correction pour ANSI : 
    /// https://texthelp.com/kb/Topic/detecting-file-encoding-with-c
    /// 
    /// Encoding :
    /// https://docs.microsoft.com/fr-fr/dotnet/api/system.text.encoding?view=netframework-4.7.2
    ///
    /// ainsi que 
    /// https://stackoverflow.com/questions/3825390/effective-way-to-find-any-files-encoding
    /// https://github.com/dotnet/roslyn/blob/master/src/EditorFeatures/Text/LineReaderTextSource.cs
    ///
    /// </summary>
        public static Encoding GetFileEncoding(string p_FileName)
        {
            // Detection order is: a byte order mark in the first 4 bytes, then an explicit UTF-8
            // declaration in the text, then a byte scan. For files shorter than 4 bytes, the
            // buffer slots that were not read stay zero.
            FileStream fs;
            Encoding enc = Encoding.Default;
            var buffer = new byte[4];
            fs = new FileStream(p_FileName, FileMode.Open, FileAccess.Read, FileShare.Read);
            if (fs.CanSeek)
            {
                fs.Read(buffer, 0, 4);
                if (buffer[0] == 0xEF & buffer[1] == 0xBB & buffer[2] == 0xBF)
                {
                    enc = Encoding.UTF8;
                }
                else if (buffer[0] == 0xFF & buffer[1] == 0xFE | buffer[0] == 0 & buffer[1] == 0 & buffer[2] == 0xFE & buffer[3] == 0xFF)
                {
                    enc = Encoding.Unicode;
                }
                else if (buffer[0] == 0xFE & buffer[1] == 0xFF)
                {
                    enc = Encoding.BigEndianUnicode;
                }
                else if (buffer[0] == 43 & buffer[1] == 47 & buffer[2] == 118)
                {
                    // "+/v" is the UTF-7 signature.
                    enc = Encoding.UTF7;
                }
                else
                {
                    // ANSI
                    enc = Encoding.Default;
                }

                fs.Seek(0, SeekOrigin.Begin);
            }

            fs.Close();
            // Si fichier ANSI ou UTF-8, on distingue en cherchant encoding dans le fichier
            if (ReferenceEquals(enc, Encoding.Default))
            {
                // Without a byte order mark the file is read twice in full, once as text and once
                // as bytes. A utf-8 charset or encoding declaration, or pure ASCII content, gives
                // UTF-8. Any byte above 127 without such a declaration gives ANSI
                // (Encoding.Default).
                enc = Encoding.UTF8;
                var sr = new StreamReader(p_FileName);
                string l_SrLower = sr.ReadToEnd();
                l_SrLower = l_SrLower.ToLower();
                sr.Close();
                // Si le fichier ne contient pas de mention encoding on vérifie manuellement si le fichier est ANSI : s'il contient des caractère > 127
                if (!l_SrLower.Contains("charset=utf-8") && !l_SrLower.Contains("encoding=\"utf-8\""))
                {
                    byte[] l_Array = File.ReadAllBytes(p_FileName);
                    foreach (byte b in l_Array)
                    {
                        if (b > 127)
                        {
                            enc = Encoding.Default;
                            break;
                        }
                    }
                }
            }

            return enc;
        }

        // Conversion UTF8 vers ANSI
        public static bool Convert_UTF8_to_ANSI(string file_source, string file_destination)
        {
            return Convert_Encoding(file_source, file_destination, Encoding.UTF8, Encoding.Default);
        }

        // Conversion ANSI vers UTF8
        public static bool Convert_ANSI_to_UTF8(string file_source, string file_destination)
        {
            return Convert_Encoding(file_source, file_destination, Encoding.Default, Encoding.UTF8);
        }

        public static bool Convert_Encoding(string file_source, string file_destination, Encoding encoding_source, Encoding encoding_destination)
        {
            // The detected encoding is compared by reference, so callers must pass the shared
            // Encoding.UTF8 or Encoding.Default instances. Any other instance, or a file detected
            // in another encoding, returns false without touching any file.
            if (!ReferenceEquals(GetFileEncoding(file_source), encoding_source))
            {
                return false;
            }

            var sr = new StreamReader(file_source, encoding_source);
            string f = sr.ReadToEnd();
            sr.Close();
            // Extraire l'information en octets
            byte[] b1 = encoding_source.GetBytes(f);
            // Conversion vers l'encodage de destination
            byte[] b2 = Encoding.Convert(encoding_source, encoding_destination, b1);
            // Construire une chaine de caractère re-formater
            f = encoding_destination.GetString(b2);
            // Ecrire une copie du fichier source en lui adjoignant l'ancienne extension
            MyProject.Computer.FileSystem.RenameFile(file_source, System.IO.Path.GetFileName(file_source) + "_temp");
            // Append mode: an existing destination keeps its content and the converted text is
            // added at its end. Characters the destination encoding cannot represent are replaced
            // according to its fallback.
            var sw = new StreamWriter(file_destination, true, encoding_destination);
            sw.Write(f);
            sw.Flush();
            sw.Close();
            if (System.IO.File.Exists(file_source))
            {
                System.IO.File.Delete(file_source + "_temp");
            }
            else
            {
                MyProject.Computer.FileSystem.RenameFile(file_source + "_temp", System.IO.Path.GetFileName(file_source));
            }
            return true;
        }

        // Transformation d'une chaine pour nommer correctement un fichier

        // ===>
        // Nom de fichier windows 
        // ~[]&'.-_#!§`%=@()+,;°^{}$ ()

        // Nom de fichier linux 
        // []&'.-_#!§`~%=@()+,;°^{}$ ()

        // http://www.cygwin.com/ml/cygwin-apps/2000-07/msg00205.html
        // http://fr.wikipedia.org/wiki/Liste_des_caract%C3%A8res_Unicode
        public static string Convert_String_to_FileName(string p_String)
        {
            // Trims the input, then replaces each character outside the allowed set with one
            // underscore, so the result has the trimmed length. For example, " Rapport: 2/3 "
            // becomes "Rapport_ 2_3". Null input throws at Trim.
            string strTemp;
            var strResult = "";
            // Enlever les espaces
            p_String = p_String.Trim();
            int i;
            var loopTo = p_String.Length - 1;
            for (i = 0; i <= loopTo; i++)
            {
                strTemp = p_String[i].ToString();
                // Binary comparison makes the ranges case-sensitive, so accented capitals such as
                // "É" become "_". '[' and ']' get their own patterns because they cannot sit
                // inside the main character list.
                if (Operators.LikeString(strTemp, "[A-Z]", CompareMethod.Binary) || Operators.LikeString(strTemp, "[a-z]", CompareMethod.Binary) || Operators.LikeString(strTemp, "[0-9]", CompareMethod.Binary) || Operators.LikeString(strTemp, "[ '!#$%&()+,;=@{}~`._-]", CompareMethod.Binary) || Operators.LikeString(strTemp, "[[]", CompareMethod.Binary) || Operators.LikeString(strTemp, "[]]", CompareMethod.Binary) || Operators.LikeString(strTemp, "[àâäéèêëïîôöùûü]", CompareMethod.Binary))
                {
                    strResult += strTemp;
                }
                else
                {
                    strResult += "_";
                }
            }

            return strResult;
        }

        // http://stackoverflow.com/questions/1404703/how-to-check-for-file-check-modify-access-rights
        public static bool CanWrite(string p_Path)
        {
            // A bare file name has an empty directory part, which Directory.Exists rejects, so the
            // result is false.
            string d = Path.GetDirectoryName(p_Path);
            var fileInfo = new FileInfo(p_Path);
            FileStream fs = null;
            bool blnOk = false;
            bool blnDelete = false;

            // Si le repertoire parent du fichier n'est pas trouvé on sort
            if (!Directory.Exists(d))
                return false;
            if (!fileInfo.Exists)
                blnDelete = true;
            try
            {
                // OpenOrCreate creates a missing file to test access, and blnDelete makes sure
                // that probe file is removed afterwards. FileShare.None makes a file held open
                // elsewhere report false.
                fs = new FileStream(p_Path, FileMode.OpenOrCreate, FileAccess.Write, FileShare.None);
                blnOk = true;
            }
            catch
            {
            }

            // fs is still null when opening failed, and the swallowed exception covers that case.
            try
            {
                fs.Close();
            }
            catch
            {
            }

            try
            {
                fs.Dispose();
            }
            catch
            {
            }

            if (blnDelete)
            {
                try
                {
                    File.Delete(p_Path);
                }
                catch (Exception)
                {
                }
            }

            return blnOk;
        }

        // Créer une sauvegarde du fichier passé en argument
        public static void CreateBackup(string p_path, bool p_remove, bool p_add_timestamp = false, string p_directory_backup = "")
        {
            // A missing source is not an error; nothing is created.
            if (System.IO.File.Exists(p_path) == false)
            {
                return;
            }

            // Backup names: "data.xml" gives "data.xml.bak", then "data.xml(2).bak",
            // "data.xml(3).bak" while taken. A timestamped name that is already taken falls back
            // to the numbered form without the timestamp.
            string newpath;
            int i = 1;
            string backuppath;

            // Si répertoire backup non défini, on sauvegarde dans le répertoire du fichier
            if (string.IsNullOrWhiteSpace(p_directory_backup))
            {
                backuppath = p_path;
            }

            // Sinon on sauvegarde dans le repertoire indiqué
            else
            {
                // Créer le répertoire s'il n'existe pas
                if (Directory.Exists(p_directory_backup) == false)
                {
                    Directory.CreateDirectory(p_directory_backup);
                }

                backuppath = System.IO.Path.Combine(p_directory_backup, System.IO.Path.GetFileName(p_path));
            }

            // Ajouter la date heure au nom de fichier de sauvegarde
            if (p_add_timestamp)
            {
                newpath = backuppath + "." + DateTimeTools.NowToFileNameString() + ".bak";
            }

            // Fichier avec un nom unique si le fichier de backup existe déjà
            else
            {
                newpath = backuppath + ".bak";
            }

            while (System.IO.File.Exists(newpath))
            {
                i += 1;
                newpath = string.Format(backuppath + "({0}).bak", i);
            }

            if (p_remove)
            {

                // Renommer dans le même répertoire
                if (string.IsNullOrWhiteSpace(p_directory_backup))
                {
                    // RenameFile takes a name, not a path, so only the file name of newpath is
                    // passed.
                    MyProject.Computer.FileSystem.RenameFile(p_path, Path.GetFileName(newpath));
                }

                // Déplacer dans le répertoire backup indiqué
                else
                {
                    MyProject.Computer.FileSystem.MoveFile(p_path, newpath);
                }
            }
            else
            {
                MyProject.Computer.FileSystem.CopyFile(p_path, newpath);
            }
        }

        // Supprimer de manière permanente, sans envoyer à la corbeille 
        public static void Delete_Permanently(string p_path)
        {
            try
            {
                System.IO.File.Delete(p_path);
            }
            catch
            {
            }
        }

        // Supprimer en envoyant à la corbeille
        public static void Delete_ToRecycleBin(string p_path)
        {
            try
            {
                // Errors may show a dialog; the exception itself is swallowed.
                Microsoft.VisualBasic.FileIO.FileSystem.DeleteFile(p_path, UIOption.OnlyErrorDialogs, RecycleOption.SendToRecycleBin);
            }
            catch
            {
            }
        }
    }
}
