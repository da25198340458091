// Stand-in for notepad.exe (another program, not rebuilt here), which the monitor 004 starts with
// Shell("notepad.exe " & path) to show the service's activity log. Like notepad it takes the whole
// command line as one file name (the monitor does not quote the path, which may hold spaces) and
// shows the file's text in a window, read-only.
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
            var l_Texte = new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, WordWrap = false, Dock = DockStyle.Fill };
            try
            {
                // Shared for writing: the service may hold its log open.
                using var l_Flux = new FileStream(l_Chemin, FileMode.Open, FileAccess.Read, FileShare.ReadWrite);
                using var l_Lecteur = new StreamReader(l_Flux);
                l_Texte.Text = l_Lecteur.ReadToEnd();
            }
            catch (Exception ex)
            {
                l_Texte.Text = ex.Message;
            }
            l_Fenetre.Controls.Add(l_Texte);
            Application.Run(l_Fenetre);
        }
    }
}
