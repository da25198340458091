using System;
using System.IO;
using System.Net;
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
        public void AutoUpdate_ReadsTheUpdateListFromTheSite()
        {
            // The product name as the kernel sees it (Application.ProductName depends on the calling assembly under Mono).
            string l_Produit = Path.GetFileName(claXmlIniManager.Get_UserAppData_Path()).ToLower();
            string l_Site = Path.Combine(Path.GetTempPath(), "kernjobs-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(l_Site, "download", l_Produit));
            var oSite = new UpdateListener(0, l_Site);
            oSite.Start();
            IWebProxy l_Proxy = WebRequest.DefaultWebProxy;
            WebRequest.DefaultWebProxy = new WebProxy("http://127.0.0.1:" + oSite.Port);
            try
            {
                var oMaj = new claAutoUpdate();
                Assert.True(oMaj.Control_Update_Launched());
                // The site answers but has no update list.
                Assert.False(oMaj.CheckUpdate());
                Assert.Equal("Impossible de télécharger la liste des mises à jour disponibles.", oMaj.Message);

                var oListe = new claXmlIniManager();
                oListe.SetValue("1.0", "last_update", "3");
                oListe.SetData("1.0", "update_files", new System.Collections.Generic.Dictionary<string, string> { { "0-2", "setup.exe" } });
                oListe.SaveTo(Path.Combine(l_Site, "download", l_Produit, l_Produit + "_update.xml"));
                Assert.False(oMaj.CheckUpdate());
                Assert.Equal("Aucune mise à jour n'est disponible pour ce programme.", oMaj.Message);
                Assert.False(oMaj.DownloadFileExists);
                Assert.False(oMaj.DownloadUpdateFile());
                Assert.False(oMaj.LaunchUpdate(true));
            }
            finally
            {
                WebRequest.DefaultWebProxy = l_Proxy;
                oSite.Stop();
            }
        }
    }
}
