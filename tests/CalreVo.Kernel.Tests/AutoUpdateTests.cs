/*
 * Drives claAutoUpdate end to end against an UpdateListener serving a temporary folder, with
 * WebRequest.DefaultWebProxy pointed at its loopback port so the kernel's HTTP requests reach it.
 * The test first checks that a site without an update list makes CheckUpdate fail with the
 * list-download message. It then writes a list offering setup.exe to the running version and
 * build, and expects CheckUpdate and DownloadUpdateFile to succeed and record the waiting update.
 * The proxy and the shared per-user auto-update file are restored in finally, because other tests
 * see the same process-wide state.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Windows.Forms;
using CalreVo.Kernel;
using Stubs.UpdateServer;
using Xunit;

namespace CalreVo.Kernel.Tests
{
    /// <summary>
    /// Automatic update against the stand-in of stubs/UpdateServer, with the HTTP proxy setting pointing
    /// www.vendor.example at it.
    /// </summary>
    public class AutoUpdateTests
    {
        [Fact]
        public void AutoUpdate_DownloadsTheUpdateOfferedToTheRunningVersion()
        {
            // The product name as the kernel sees it (Application.ProductName depends on the calling assembly under Mono).
            string l_Produit = Path.GetFileName(claXmlIniManager.Get_UserAppData_Path()).ToLower();
            // A GUID-named folder is the site root, so runs never share lists; download/<product>
            // is the folder later filled with the list and setup.exe.
            string l_Site = Path.Combine(Path.GetTempPath(), "kernjobs-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(l_Site, "download", l_Produit));
            // Where the download is expected to land and where the waiting update is recorded;
            // both sit under the real user data path, hence the cleanup in finally.
            string l_Fichier = Path.Combine(claXmlIniManager.Get_UserAppData_Path(), "Installer cache", "setup.exe");
            string l_Auto = Path.Combine(claXmlIniManager.Get_UserAppData_Path(), l_Produit + "_update_auto.xml");
            var oSite = new UpdateListener(0, l_Site);
            oSite.Start();
            // The previous proxy is kept so finally can put it back; the new one sends this
            // process's HTTP requests through the listener's port.
            IWebProxy l_Proxy = WebRequest.DefaultWebProxy;
            WebRequest.DefaultWebProxy = new WebProxy("http://127.0.0.1:" + oSite.Port);
            try
            {
                var oMaj = new claAutoUpdate();
                Assert.True(oMaj.Control_Update_Launched());
                // The site answers but has no update list.
                Assert.False(oMaj.CheckUpdate());
                Assert.Equal("Impossible de télécharger la liste des mises à jour disponibles.", oMaj.Message);

                // The list offers setup.exe to the running version and build (the SDK's "1.0.0+<revision>": section "1.0", build 0).
                var oVersion = new Version(Application.ProductVersion.Split('+')[0]);
                // Section name is major.minor, so 1.0.0 gives "1.0"; the Split drops the
                // "+<revision>" part that Version would reject.
                string l_Section = oVersion.Major + "." + oVersion.Minor;
                File.WriteAllText(Path.Combine(l_Site, "download", l_Produit, "setup.exe"), "setup");
                string l_Liste = Path.Combine(l_Site, "download", l_Produit, l_Produit + "_update.xml");
                var oListe = new claXmlIniManager();
                // last_update is one above the running build, e.g. 1 for build 0, and update_files
                // maps "0-<build>" to setup.exe, which is what makes an update count as available
                // here.
                oListe.SetValue(l_Section, "last_update", (oVersion.Build + 1).ToString());
                oListe.SetData(l_Section, "update_files", new Dictionary<string, string> { { "0-" + oVersion.Build, "setup.exe" } });
                oListe.SaveTo(l_Liste);
                // The size attribute is inserted into the saved XML text by replacement; 5 is the
                // byte length of "setup", and the final check expects it back as update_filesize.
                File.WriteAllText(l_Liste, File.ReadAllText(l_Liste).Replace("value=\"setup.exe\"", "value=\"setup.exe\" size=\"5\""));
                Assert.True(oMaj.CheckUpdate());
                Assert.Equal("Une mise à jour est disponible pour ce programme.", oMaj.Message);

                // After the download, the auto-update file must name the downloaded path as
                // waiting, the section as last_version and the running build as last_update.
                Assert.True(oMaj.DownloadUpdateFile());
                Assert.Equal("setup", File.ReadAllText(l_Fichier));
                var oAuto = new claXmlIniManager();
                oAuto.Load_ThisPath(l_Auto);
                Assert.Equal(l_Fichier, oAuto.GetValue("AutoUpdate", "update_waiting"));
                Assert.Equal(l_Section, oAuto.GetValue("AutoUpdate", "last_version"));
                Assert.Equal(oVersion.Build.ToString(), oAuto.GetValue("AutoUpdate", "last_update"));
                Assert.Equal("5", oAuto.GetValue("AutoUpdate", "update_filesize"));
            }
            finally
            {
                WebRequest.DefaultWebProxy = l_Proxy;
                oSite.Stop();
                // No update left waiting for the next claAutoUpdate.
                var oAuto = new claXmlIniManager();
                oAuto.Load_ThisPath(l_Auto);
                // Only update_waiting is cleared, leaving the other auto-update values in the file
                // as they are.
                oAuto.SetValue("AutoUpdate", "update_waiting", "");
                oAuto.Save();
                File.Delete(l_Fichier);
            }
        }
    }
}
