using System;
using System.Diagnostics;
using System.Net;
using Microsoft.VisualBasic;
using CalreVo.Kernel;

namespace CalreVo.Kernel
{

    public class claWebClient
    {
        public claWebClient()
        {
            _BaseAddress = "http://www.vendor.example";
            _Message = "";
        }
        ~claWebClient()
        {
        }
        #region "---------- PROPERTIES ----------"
        private string _BaseAddress;
        public string BaseAddress
        {
            get
            {
                return _BaseAddress;
            }
            set
            {
                _BaseAddress = value;
            }
        }

        private string _Message;
        public string Message
        {
            get
            {
                return _Message;
            }
        }

        #endregion

        /// <summary>
        /// Returns true only for a 200 reply from BaseAddress within 10 seconds; otherwise Message
        /// holds the reason. Message is cleared first, so it reflects this call only.
        /// </summary>
        public bool CheckInternet()
        {

            HttpWebResponse oReqHttpWebR = null;

            _Message = "";
            try
            {
                HttpWebRequest oHttpWebR = (HttpWebRequest)WebRequest.Create(_BaseAddress);
                // Délai d'attente de 10 secondes
                // Wait delay of 10 secondes
                oHttpWebR.Timeout = 10000;
                // Uses the system proxy with the logged-on user's credentials so that an
                // authenticating proxy does not reject the check.
                oHttpWebR.Proxy = WebRequest.DefaultWebProxy;
                oHttpWebR.Proxy.Credentials = CredentialCache.DefaultCredentials;
                oReqHttpWebR = (HttpWebResponse)oHttpWebR.GetResponse();
                // On ferme la réponse du Site et tous ce qui va avec 
                // Close the response of site and all with that go
                oHttpWebR.Abort();
                if (oReqHttpWebR.StatusCode == HttpStatusCode.OK)
                {
                    return true;
                }
                // GetResponse throws WebException for error statuses such as 404 or 500, so this
                // line is reached only by other non-200 replies.
                _Message = oReqHttpWebR.StatusDescription;
                return false;
            }
            catch (WebException exp)
            {
                _Message = exp.Message;
                return false;
            }
            catch (Exception exp)
            {
                _Message = exp.Message;
                return false;
            }
            
        }

        public bool DownloadFile(string p_Url, string p_Path)
        {
            WebClient o;
            o = new WebClient();
            _Message = "";
            try
            {
                o.BaseAddress = _BaseAddress;
                // The existing file is deleted before the download starts, so a failed download
                // does not leave the previous file in place.
                if (System.IO.File.Exists(p_Path))
                {
                    // On le supprime, voila c'est fait
                    // deleted!
                    System.IO.File.Delete(p_Path);
                }
                // A relative p_Url is resolved against BaseAddress.
                o.DownloadFile(p_Url, p_Path);
            }
            catch (Exception exp)
            {
                _Message = exp.Message;
                // On se débarasse du Client Web en fermére tout
                // Free aboir the web client in closing them
                o.Dispose();
                return false;
            }
            // On se débarasse du Client Web en fermeture tout
            // Free aboir the web client in closing them
            o.Dispose();
            return true;
        }

        public static void Atteindre_URL(string p_site)
        {
            const string PB_SITE_WEB = "Une erreur s'est produite dans la communication avec votre navigateur web.";
            string v_Web = p_site.Trim();

            if (! (v_Web.StartsWith("http://") || v_Web.StartsWith("https://")))
            {
                v_Web = "http://" + v_Web;
            }

            try
            {
                Process.Start(v_Web);
            }
            catch (Exception)
            {
                // Failure is reported to the user and never thrown to the caller.
                Interaction.MsgBox(PB_SITE_WEB, Microsoft.VisualBasic.MsgBoxStyle.Critical, "Sytem error");
            }
        }
    }


}
