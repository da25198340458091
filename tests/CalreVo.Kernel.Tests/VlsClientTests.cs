/*
 * Starts a VlsListener on a port the system chooses, then checks that a claClientVLS query against
 * it fails with E#0604 and leaves no options. It also checks that every later session start or
 * connection test returns false.
 */
using CalreVo.Kernel;
using Stubs.VlsServer;
using Xunit;

namespace CalreVo.Kernel.Tests
{
    /// <summary>
    /// Licence-server client against the stand-in of stubs/VlsServer, which refuses every request.
    /// </summary>
    public class VlsClientTests
    {
        [Fact]
        public void ClientVLS_StopsAtTheServersRefusal()
        {
            // Port 0 lets the system pick a free port, which is read back through oServeur.Port.
            var oServeur = new VlsListener(0);
            oServeur.Start();
            try
            {
                var oClient = new claClientVLS(new ClaLocalisation(), 4, 1) { Afficher_Messages_Serveur = false };
                Assert.False(oClient.Interroger_Serveur("127.0.0.1", oServeur.Port));
                Assert.Equal("E#0604", oClient.Code_Erreur);
                Assert.Equal("Le serveur n'a pas trouvé de licence.", oClient.Message_Erreur);
                Assert.Null(oClient.Options);

                // No session can start after a refused query.
                Assert.False(oClient.Demarrer_Session(""));
                // Code_Erreur is overwritten by each call, so it now reports the refused session
                // rather than the query.
                Assert.Equal("E#0705", oClient.Code_Erreur);
                Assert.False(oClient.Demarrer_Session_Rapide("127.0.0.1", oServeur.Port));
                Assert.False(oClient.Tester_Connexion("127.0.0.1", oServeur.Port));
            }
            finally
            {
                // Stopping in finally releases the listener's port even when an assertion fails.
                oServeur.Stop();
            }
        }
    }
}
