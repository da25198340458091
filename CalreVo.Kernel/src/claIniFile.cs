/*
 * Reads and writes configuration files in two ways. The Windows private-profile API reads and
 * writes single keys. Legacy VB file I/O loads a whole section as raw lines, or reads and writes
 * one line. Every operation needs FilePath, which one of the Set* methods fills in. A loaded
 * section is walked with GetFirstSectionLine and GetNextSectionLine, and each line is split into
 * zones read through get_Zone. Read failures in LoadSection and write failures in WriteOneShot are
 * shown to the user in a localized message box.
 */
using System;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.VisualBasic;
using System.Windows.Forms;
using CalreVo.Kernel;
using System.IO;
using System.Text;

namespace CalreVo.Kernel
{
    public class ClaIniFile
    {
        /// <summary>
        /// Non-empty lines of the section most recently loaded by LoadSection, in file order and
        /// trimmed.
        /// </summary>
        private string[] v_Section;
        /// <summary>
        /// Cursor into v_Section; -1 means no line has been selected yet.
        /// </summary>
        private short v_SectionLine;
        /// <summary>
        /// Fields of the current section line, split on v_Separator.
        /// </summary>
        private string[] v_Zone;
        private short v_NumZone;
        /// <summary>
        /// Last line read by fm_Lire_1_ligne, already trimmed; it is also the line that
        /// fm_Ecrire_1_ligne writes.
        /// </summary>
        private string v_Tampon;
        private string v_Separator;
        /// <summary>
        /// Buffer size, in characters, passed to GetPrivateProfileString; values longer than the
        /// buffer are truncated.
        /// </summary>
        private int v_TailleValeur;
        public string FilePath;
        private int FileNumber;
        /// <summary>
        /// Count of lines read or written in the current operation; it is used in the error message
        /// to point to the failing record.
        /// </summary>
        private int FileEnreg;
        private int FileError;
        private string FileDescription;
        /// <summary>
        /// Uses the ANSI entry points, so keys and values go through the system code page.
        /// </summary>
        [DllImport("Kernel32", EntryPoint = "GetPrivateProfileStringA")]
        private static extern int GetPrivateProfileString(string AppName, string KeyName, string KeyDefault, StringBuilder ReturnedString, int Size, string FileName);
        [DllImport("Kernel32", EntryPoint = "WritePrivateProfileStringA")]
        private static extern int WritePrivateProfileString(string AppName, string KeyName, string keydefault, string FileName);
        private ClaLocalisation v_Local = new ClaLocalisation("calrevo.kernel.vskernel10");

        public ClaIniFile()
        {
            v_Section = new string[0];
            v_SectionLine = -1;
            v_Zone = new string[0];
            v_NumZone = -1;
            v_Tampon = "";
            v_Separator = "|";
            v_TailleValeur = 256;
            FilePath = "";
            FileNumber = 0;
            FileEnreg = 0;
            FileError = 0;
            FileDescription = "";
        }

        ~ClaIniFile()
        {
        }

        /// <summary>
        /// A path starting with "." is ignored and leaves FilePath unchanged. If no file exists at
        /// the path, an empty file with one blank line is created so later reads and profile calls
        /// find a file.
        /// </summary>
        public void SetFilePath(ref string p_Path)
        {
            if (p_Path.StartsWith("."))
            {
                return;
            }
            FilePath = p_Path;
            if (string.IsNullOrEmpty(FileSystem.Dir(FilePath, FileAttribute.Normal)))
            {
                FileNumber = FileSystem.FreeFile();
                FileSystem.FileOpen(FileNumber, FilePath, OpenMode.Output, OpenAccess.Default);
                FileSystem.PrintLine(FileNumber);
                FileSystem.FileClose(FileNumber);
            }
        }
        public void SetFileName(ref string p_Name)
        {
            // Resolves the name against the application's startup folder.
            string l_Path = System.Windows.Forms.Application.StartupPath + @"\" + p_Name;
            SetFilePath(ref l_Path);
        }
        public void SetFileApplication()
        {
            string l_Name = Application.ProductName + ".ini";
            SetFileName(ref l_Name);
        }
        /// <summary>
        /// Builds ApplicationData\Company\Product and creates the folder if it is missing, so files
        /// can be opened there right away.
        /// </summary>
        public static string Get_UserAppData_Path()
        {
            string l_Path = Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), Application.CompanyName);
            l_Path = Path.Combine(l_Path, Application.ProductName);
            if (string.IsNullOrEmpty(FileSystem.Dir(l_Path, FileAttribute.Directory)))
            {
                FileSystem.MkDir(l_Path);
            }
            return l_Path;
        }
        public void Set_UserAppData_FileName(ref string p_FileName)
        {
            string l_Path = Get_UserAppData_Path();
            l_Path = Path.Combine(l_Path, p_FileName);
            SetFilePath(ref l_Path);
        }
        public void Set_UserAppData_Application()
        {
            string l_Name = Application.ProductName + ".cfg";
            Set_UserAppData_FileName(ref l_Name);
        }

        public static string Get_CommonAppData_Path()
        {
            // returns the common application folder with Company and Product subfolders
            string l_Path = Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), Application.CompanyName);
            l_Path = Path.Combine(l_Path, Application.ProductName);
            if (string.IsNullOrEmpty(FileSystem.Dir(l_Path, FileAttribute.Directory)))
            {
                FileSystem.MkDir(l_Path);
            }
            return l_Path;
        }

        /// <summary>
        /// Scans for a trimmed line equal to "[p_Section]". It then collects the following
        /// non-empty lines until the next line starting with "[" or the end of the file. Returns
        /// false if FilePath is empty, the header is absent, or reading fails. Any earlier loaded
        /// section is cleared first, even when false is returned.
        /// </summary>
        public bool LoadSection(ref string p_Section)
        {
            if (string.IsNullOrEmpty(FilePath))
            {
                return false;
            }

            string IntitulerSection = "[" + p_Section + "]";
            string Msg;
            short v_NumLigne = -1;
            v_Section = new string[0];
            v_Tampon = "";
            try
            {
                FileNumber = FileSystem.FreeFile();
                FileSystem.FileOpen(FileNumber, FilePath, OpenMode.Input, OpenAccess.Default);
                FileEnreg = 0;
                // Uses the non-short-circuit | operator; the loop stops at end of file or once the
                // header line has been read.
                while (!(FileSystem.EOF(FileNumber) | (v_Tampon ?? "") == (IntitulerSection ?? "")))
                {
                    fm_Lire_1_ligne();
                }
                // If EOF and not SectionPresent
                if (FileSystem.EOF(FileNumber) && (v_Tampon ?? "") != (IntitulerSection ?? ""))
                {
                    FileSystem.FileClose(FileNumber);
                    return false;
                }
                while (!FileSystem.EOF(FileNumber))
                {
                    fm_Lire_1_ligne();
                    if (v_Tampon.StartsWith("["))
                    {
                        break;
                    }
                    if (v_Tampon.Length > 0)
                    {
                        v_NumLigne += 1;
                        Array.Resize(ref v_Section, v_NumLigne + 1);
                        v_Section[v_NumLigne] = v_Tampon;
                    }
                }
                FileSystem.FileClose(FileNumber);
                return true;
            }
            catch
            {
                // Only the first error number and description are kept, because they are captured
                // only while FileError is still zero.
                if (FileError == 0)
                {
                    FileError = Information.Err().Number;
                    FileDescription = Information.Err().Description;
                }
                FileSystem.FileClose(FileNumber);
                Msg = v_Local.GetText(0, "_#0122", "Impossible de lire %1", FilePath + "\r\n");
                if (FileEnreg > 0)
                {
                    Msg = Msg + v_Local.GetText(0, "_#0123", "Enregistrement %1", FileEnreg + "\r\n");
                }
                Msg = Msg + "[" + FileError + "] " + FileDescription;
                Interaction.MsgBox(Msg, MsgBoxStyle.Exclamation, v_Local.GetText(0, "_#0124", "Erreur fichier %1", FilePath));
                return false;
            }
        }

        /// <summary>
        /// Restarts iteration and selects the first line. It returns false when the section is
        /// empty, in which case there are no zones.
        /// </summary>
        public bool GetFirstSectionLine()
        {
            v_Zone = new string[0];
            v_SectionLine = -1;
            return Information.UBound(v_Section, 1) > -1 && GetNextSectionLine();
        }

        public bool GetNextSectionLine()
        {
            if (v_SectionLine < Information.UBound(v_Section, 1))
            {
                v_SectionLine += 1;
                // Splitting on the first character of the separator; with "|", the line "a|b||c"
                // gives the zones "a", "b", "", "c".
                v_Zone = v_Section[v_SectionLine].Split(Conversions.ToChar(v_Separator));
                return true;
            }
            return false;
        }

        /// <summary>
        /// Returns only the first line of the file, trimmed and with surrounding double quotes
        /// removed. An empty FilePath or a read failure gives an empty string.
        /// </summary>
        public string ReadOneShot()
        {
            if (string.IsNullOrEmpty(FilePath))
            {
                return "";
            }
            try
            {
                FileNumber = FileSystem.FreeFile();
                FileSystem.FileOpen(FileNumber, FilePath, OpenMode.Input, OpenAccess.Default);
                FileEnreg = 0;
                fm_Lire_1_ligne();
            }
            catch
            {
                v_Tampon = "";
            }
            finally
            {
                FileSystem.FileClose(FileNumber);
            }
            return v_Tampon.Trim('"');
        }

        /// <summary>
        /// Output mode truncates the file, so afterwards it holds just this one line.
        /// </summary>
        public void WriteOneShot(ref string p_Chaine)
        {
            if (string.IsNullOrEmpty(FilePath))
            {
                return;
            }
            try
            {
                FileNumber = FileSystem.FreeFile();
                FileSystem.FileOpen(FileNumber, FilePath, OpenMode.Output, OpenAccess.Default);
                FileEnreg = 0;
                v_Tampon = p_Chaine;
                fm_Ecrire_1_ligne();
            }
            catch
            {
                FileError = Information.Err().Number;
                FileDescription = Information.Err().Description;
                string Msg = v_Local.GetText(0, "_#0125", "Impossible d'écrire dans %1", FilePath + "\r\n");
                Msg = Msg + "[" + FileError + "] " + FileDescription;
                Interaction.MsgBox(Msg, MsgBoxStyle.Exclamation, v_Local.GetText(0, "_#0124", "Erreur fichier %1", FilePath));
            }
            finally
            {
                FileSystem.FileClose(FileNumber);
            }
        }

        public string ReadKey(ref string p_Section, ref string p_Key, string p_ValeurDefaut = "")
        {
            string ValeurDefaut = "";
            StringBuilder Retour;
            int Resultat = 0;

            if (string.IsNullOrEmpty(FilePath))
            {
                return "";
            }

            Retour = new StringBuilder(v_TailleValeur);
            // An empty default is passed so that a return length of 0 can be detected; a key that
            // is present but empty therefore also yields p_ValeurDefaut.
            Resultat = GetPrivateProfileString(p_Section, p_Key, ValeurDefaut, Retour, v_TailleValeur, FilePath);
            if (Resultat == 0)
            {
                return p_ValeurDefaut;
            }

            return Retour.ToString();
        }

        public void WriteKey(ref string p_Section, ref string p_Key, ref string p_Valeur)
        {
            if (string.IsNullOrEmpty(FilePath))
            {
                return;
            }
            WritePrivateProfileString(p_Section, p_Key, p_Valeur, FilePath);
        }

        public void DeleteKey(ref string p_Section, ref string p_Key)
        {
            if (string.IsNullOrEmpty(FilePath))
            {
                return;
            }
            // A null value makes the profile API delete the key instead of writing it.
            WritePrivateProfileString(p_Section, p_Key, null, FilePath);
        }

        public void DeleteSection(ref string p_Section)
        {
            if (string.IsNullOrEmpty(FilePath))
            {
                return;
            }
            // A null key name makes the profile API delete the whole section.
            WritePrivateProfileString(p_Section, null, null, FilePath);
        }

        private void fm_Lire_1_ligne()
        {
            FileEnreg += 1;
            v_Tampon = FileSystem.LineInput(FileNumber);
            v_Tampon = v_Tampon.Trim();
        }

        private void fm_Ecrire_1_ligne()
        {
            FileEnreg += 1;
            FileSystem.PrintLine(FileNumber, v_Tampon);
        }

        /// <summary>
        /// Indices past the last zone return an empty string, so optional trailing fields can be
        /// read without checking the count.
        /// </summary>
        public string get_Zone(short Index)
        {
            string retour = null;
            if (Index <= Information.UBound(v_Zone, 1))
            {
                retour = v_Zone[Index];
            }
            else
            {
                retour = "";
            }
            return retour;
        }

        public string Separator
        {
            get
            {
                return v_Separator;
            }
            set
            {
                // Only the first character is kept, because the split uses a single char.
                v_Separator = value[0].ToString();
            }
        }
        public short SectionCount
        {
            get
            {
                // UBound of an empty array is -1, so this gives 0 before any section is loaded.
                return (short)(Information.UBound(v_Section, 1) + 1);
            }
        }

    }
}
