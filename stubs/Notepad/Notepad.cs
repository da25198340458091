// Stand-in for notepad.exe (another program, not rebuilt here), which the monitor starts with
// Shell("notepad.exe " & path) to show the service's activity log. Like notepad it takes the whole
// command line as one file name (the monitor does not quote the path, which may hold spaces) and
// shows the file's text in a window, read-only, one list line per text line (Mono's multiline
// TextBox takes seconds to lay out a log of a few thousand lines).
using System;
using System.IO;
using System.Windows.Forms;

namespace Notepad
{
    static class Program
    {
        [STAThread]
        static void Main(string[] args)
        {
            string l_Chemin = string.Join(" ", args);
            var l_Fenetre = new Form { Text = Path.GetFileName(l_Chemin) + " - Notepad", Width = 800, Height = 600 };
            var l_Lignes = new ListBox { Dock = DockStyle.Fill, IntegralHeight = false, HorizontalScrollbar = true };
            try
            {
                // Shared for writing: the service may hold its log open.
                using var l_Flux = new FileStream(l_Chemin, FileMode.Open, FileAccess.Read, FileShare.ReadWrite);
                using var l_Lecteur = new StreamReader(l_Flux);
                l_Lignes.Items.AddRange(l_Lecteur.ReadToEnd().Replace("\r\n", "\n").Split('\n'));
            }
            catch (Exception ex)
            {
                l_Lignes.Items.Add(ex.Message);
            }
            l_Fenetre.Controls.Add(l_Lignes);
            Application.Run(l_Fenetre);
        }
    }
}
