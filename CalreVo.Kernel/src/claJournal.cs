/*
 * Writes a text log with optional timestamps and a stopwatch-based timing trace. In non-permanent
 * mode the constructor opens the file once and overwrites it, and it stays open until Dispose. In
 * permanent mode each write opens the file in append mode and closes it again, and only this mode
 * supports PurgerJournal. Timing lines gathered between StartChrono and StopChrono are buffered in
 * _ChronoLog and written in a single block. All write failures are swallowed, so logging never
 * throws to the caller.
 */
using CalreVo.Kernel;
using System;
using Microsoft.VisualBasic;
using System.IO;
using System.Diagnostics;

namespace CalreVo.Kernel
{
    public class claJournal : IDisposable, IclaJournal
    {
        private StreamWriter _SW = default(StreamWriter);
        private string _CheminFichier;
        /// <summary>
        /// Selects between append-per-write mode (true) and a single writer opened at construction
        /// that overwrites the file (false).
        /// </summary>
        private bool _Permanent;
        private bool _EcrireHeure = true;
        private Stopwatch _Chrono = null;
        private TimeSpan _ChronoElapsed;
        /// <summary>
        /// Buffered timing lines, each starting with the total and step durations; it is emptied
        /// whenever it is written.
        /// </summary>
        private string _ChronoLog = "";
        /// <summary>
        /// Set by AjouterWarning and never cleared, so it tells whether any warning was logged
        /// during this instance's life.
        /// </summary>
        private bool _Warning;
        public claJournal(string p_Fichier, bool p_Permanent = false)
        {
            // A name without a root, such as "run.log", is placed under
            // ApplicationData\Company\Product.
            if (string.IsNullOrEmpty(Path.GetPathRoot(p_Fichier)))
            {
                _CheminFichier = Path.Combine(f_Get_UserAppData_Path(), p_Fichier);
            }
            else
            {
                _CheminFichier = p_Fichier;
            }
            _Permanent = p_Permanent;
            _Warning = false;
            if (!_Permanent)
            {
                try
                {
                    _SW = new StreamWriter(_CheminFichier, _Permanent);
                    _SW.AutoFlush = true;
                }
                catch
                {
                    try
                    {
                        // If the file cannot be opened, for example because another process holds
                        // it, a timestamp is inserted before the extension and that file is tried
                        // instead. If that also fails the writer stays null and every later write
                        // is dropped.
                        _SW = new StreamWriter(Path.ChangeExtension(_CheminFichier, "." + DateTimeTools.NowToFileNameString() + Path.GetExtension(_CheminFichier)), _Permanent);
                        _SW.AutoFlush = true;
                    }
                    catch
                    {
                        _SW = null;
                    }
                }
            }
        }
        ~claJournal()
        {
        }

        public bool Warning
        {
            get
            {
                return _Warning;
            }
        }

        public bool EcrireHeure
        {
            get
            {
                return _EcrireHeure;
            }
            set
            {
                _EcrireHeure = value;
            }
        }

        public string CheminFichier
        {
            get
            {
                return _CheminFichier;
            }
        }

        public void Dispose()
        {
            if (_SW != null)
            {
                _SW.Close();
                _SW.Dispose();
            }
        }

        public void AjouterInfo(string p_texte)
        {
            f_AjouterTexte(p_texte, _EcrireHeure);
        }

        public void AjouterWarning(string p_texte)
        {
            f_AjouterTexte(p_texte, _EcrireHeure);
            _Warning = true;
        }

        public override string ToString()
        {
            if (!File.Exists(_CheminFichier))
            {
                return "";
            }
            // FileShare.ReadWrite lets this read the file while this instance's own writer still
            // has it open.
            using (FileStream l_FS = new FileStream(_CheminFichier, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            using (StreamReader l_SR = new StreamReader(l_FS))
            {
                return l_SR.ReadToEnd();
            }
        }

        public void AfficherJournal()
        {
            if (!File.Exists(_CheminFichier))
            {
                return;
            }
            string l_com = "notepad.exe \"" + _CheminFichier + "\"";
            try
            {
                Interaction.Shell(l_com, AppWinStyle.NormalFocus);
            }
            catch
            {
            }
        }

        /// <summary>
        /// Keeps only the last p_Nb_Lignes lines: with 1000 lines and 200 to keep, indices 800 to
        /// 999 are rewritten. A file already at or under the limit is left untouched, and any
        /// failure leaves it as it is or deleted.
        /// </summary>
        public void PurgerJournal(int p_Nb_Lignes)
        {
            // ne purge pas un journal non permanent
            if (!_Permanent)
            {
                return;
            }
            if (!File.Exists(_CheminFichier))
            {
                return;
            }
            try
            {
                string[] tampon = File.ReadAllLines(_CheminFichier);
                if (tampon.Length > p_Nb_Lignes)
                {
                    try
                    {
                        File.Delete(_CheminFichier);
                    }
                    catch
                    {
                        return;
                    }
                    try
                    {
                        _SW = new StreamWriter(_CheminFichier, _Permanent);
                        _SW.AutoFlush = true;
                    }
                    catch
                    {
                        return;
                    }
                    int l_I;
                    int loopTo = tampon.Length - 1;
                    for (l_I = tampon.Length - p_Nb_Lignes; l_I <= loopTo; l_I++)
                    {
                        _SW.WriteLine(tampon[l_I]);
                    }
                    _SW.Close();
                    _SW = null;
                }
            }
            catch (Exception ex)
            {
            }
        }

        /// <summary>
        /// Ignored for permanent logs. When the stopwatch is already running it is not restarted.
        /// The step reference is reset to zero, so the next step duration is measured from the
        /// stopwatch's start.
        /// </summary>
        public void StartChrono(string p_texte)
        {
            if (_Permanent)
            {
                return;
            }
            if (_Chrono is null)
            {
                _Chrono = new Stopwatch();
            }
            _ChronoElapsed = TimeSpan.Zero;
            // On the first call the stopwatch has not started yet, so this line is stamped with
            // zero times.
            _ChronoLog = f_getChronoTime() + p_texte;
            if (!_Chrono.IsRunning)
            {
                _Chrono.Start();
            }
        }
        public void ResetChrono()
        {
            if (_Chrono != null)
            {
                _Chrono.Reset();
            }
        }
        /// <summary>
        /// While timing, the line is only buffered; otherwise it is written at once, always with a
        /// timestamp, regardless of EcrireHeure.
        /// </summary>
        public void AjouterChrono(string p_texte)
        {
            if (_Chrono != null)
            {
                if (_Chrono.IsRunning)
                {
                    _ChronoLog = _ChronoLog + "\r\n" + f_getChronoTime() + p_texte;
                }

                else
                {
                    f_AjouterTexte(p_texte, true);
                }
            }
            else
            {
                f_AjouterTexte(p_texte, true);
            }
        }
        /// <summary>
        /// The stopwatch is stopped before writing. This keeps f_AjouterTexte from writing the same
        /// buffer a second time through its running-chrono branch. The block is written without a
        /// timestamp, because each line already carries its own durations.
        /// </summary>
        public void StopChrono(string p_texte)
        {
            if (_Chrono != null)
            {
                _ChronoLog = _ChronoLog + "\r\n" + f_getChronoTime() + p_texte;
                if (_Chrono.IsRunning)
                {
                    _Chrono.Stop();
                }
                f_AjouterTexte(_ChronoLog, false);
                _ChronoLog = "";
            }
        }

        private string f_Get_UserAppData_Path()
        {
            string l_Path = Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), System.Windows.Forms.Application.CompanyName);
            l_Path = Path.Combine(l_Path, System.Windows.Forms.Application.ProductName);
            if (string.IsNullOrEmpty(FileSystem.Dir(l_Path, FileAttribute.Directory)))
            {
                FileSystem.MkDir(l_Path);
            }
            return l_Path;
        }
        private void f_AjouterTexte(string p_texte, bool p_ecrireHeure)
        {
            string l_txt = "";
            try
            {
                if (_Permanent)
                {
                    try
                    {
                        _SW = new StreamWriter(_CheminFichier, _Permanent);
                        _SW.AutoFlush = true;
                    }
                    catch
                    {
                        _SW = null;
                        return;
                    }
                }
                else
                {
                    if (_SW == null)
                    {
                        return;
                    }
                }
                // Pending timing lines are written ahead of an ordinary message, so the log keeps
                // them in time order.
                if (_Chrono != null)
                {
                    if (_Chrono.IsRunning)
                    {
                        _SW.WriteLine("{0}", _ChronoLog);
                        _ChronoLog = "";
                    }
                }
                if (p_ecrireHeure)
                {
                    l_txt = DateTimeTools.NowInSeconds() + " : ";
                }
                l_txt = l_txt + p_texte;
                _SW.WriteLine("{0}", l_txt);
                // Closing after each write in permanent mode frees the file between entries.
                if (_Permanent)
                {
                    _SW.Close();
                    _SW = null;
                }
            }
            catch (Exception ex)
            {
            }
        }

        /// <summary>
        /// Returns the total elapsed time and the time since the previous call. For example,
        /// readings at 1.5 s and then 4.0 s give "00:00:04.000 (00:00:02.500) ". Each call moves
        /// the step reference forward.
        /// </summary>
        private string f_getChronoTime()
        {
            if (_Chrono.IsRunning)
            {
                TimeSpan chronoelapsed = _Chrono.Elapsed;
                TimeSpan Taille_last = chronoelapsed - _ChronoElapsed;
                _ChronoElapsed = chronoelapsed;
                return string.Format("{0:00}:{1:00}:{2:00}.{3:000}", chronoelapsed.Hours, chronoelapsed.Minutes, chronoelapsed.Seconds, chronoelapsed.Milliseconds) + " (" + string.Format("{0:00}:{1:00}:{2:00}.{3:000}", Taille_last.Hours, Taille_last.Minutes, Taille_last.Seconds, Taille_last.Milliseconds) + ") ";
            }
            else
            {
                return "00:00:00.000 (00:00:00.000) ";
            }
        }

    }
}
