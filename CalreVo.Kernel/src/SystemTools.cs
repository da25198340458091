/*
 * Static helpers for a WinForms client that answer questions about the machine and keep forms on
 * screen. They read the session type, display DPI, monitor layout, Windows and .NET Framework
 * versions, services, network state, call stack and process memory. Screen helpers share one
 * lookup: GetScreens finds the monitor under a point, and FitFormInCurrentScreen falls back to
 * GetFullBounds when no monitor holds the form. Registry checks go through a ClaRegistryBase read
 * with a default value, and network checks rely on IsServerVersion's WMI query. No state is kept
 * between calls, so methods can be called in any order.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Management;
using System.Net.NetworkInformation;
using System.Runtime.InteropServices;
using System.ServiceProcess;
using System.Windows.Forms;
using Microsoft.VisualBasic;

namespace CalreVo.Kernel
{
    /// <summary>
    /// Holds no fields, only static methods and Win32 imports, so every call works from the live
    /// system state.
    /// </summary>
    public class SystemTools
    {
        /// <summary>
        /// The ANSI entry point is used; given the "DISPLAY" driver it yields a device context for
        /// the whole display, which must be released with DeleteDC.
        /// </summary>
        [DllImport("gdi32", EntryPoint = "CreateDCA")]
        private static extern int CreateDC(string driver, IntPtr device, IntPtr output, IntPtr devMode);
        [DllImport("gdi32", EntryPoint = "DeleteDC")]
        private static extern int DeleteDC(IntPtr dc);
        [DllImport("user32", EntryPoint = "SetProcessDPIAware")]
        private static extern bool SetProcessDPIAware();
        [DllImport("gdi32", EntryPoint = "GetDeviceCaps")]
        private static extern int GetDeviceCaps(IntPtr hdc, int intIndex);
        /// <summary>
        /// Index values passed to GetDeviceCaps to ask for logical pixels per inch horizontally and
        /// vertically.
        /// </summary>
        private const int LOGPIXELSX = 88;
        private const int LOGPIXELSY = 90;

        //++2020 - Utilis poour RemoteDesktopService / Windows Terminal Server
        public static bool MultiSession()
        {
            String strSessionName;
            // The SessionName variable comes from the process environment; when it is unset the
            // result is null and the method returns false.
            strSessionName = Environment.GetEnvironmentVariable("SessionName");

            if (strSessionName != null)
            {
                // Only the "RDP-" and "ICA-" prefixes count as a remote session, and the match is
                // case-sensitive; any other name gives false.
                if (strSessionName.StartsWith("RDP-") || strSessionName.StartsWith("ICA-"))

                {
                    return true;
                }
            }

            return false;
        }


        /// <summary>
        /// Accepts Back, Space, Delete and the keypad minus and decimal keys, plus the ranges
        /// D0–D9, A–Z and NumPad0–NumPad9; any other code, such as Keys.OemMinus, returns false.
        /// </summary>
        public static bool Key_IsDigitOrLetter(int KeyValue)
        {
            switch (KeyValue)
            {
                case (int)Keys.Back:
                case (int)Keys.Space:
                case (int)Keys.Delete:
                case (int)Keys.Subtract:
                case (int)Keys.Decimal:
                    return true;

                default:
                    // The range tests rely on each group having consecutive values in the Keys
                    // enum.
                    if (((int)Keys.D0 <= KeyValue) && (KeyValue <= (int)Keys.D9))
                    {
                        return true;
                    }

                    if (((int)Keys.A <= KeyValue) && (KeyValue <= (int)Keys.Z))
                    {
                        return true;
                    }

                    if (((int)Keys.NumPad0 <= KeyValue) && (KeyValue <= (int)Keys.NumPad9))
                    {
                        return true;
                    }

                    return false;
            }
        }

        /// <summary>
        /// Both factors are always written, set to 1 whenever no ratio can be worked out.
        /// </summary>
        public static void SetScaleFactor(ref Form p_Form, ref float p_XScaleFactor, ref float p_YScaleFactor)
        {
            // An empty CurrentAutoScaleDimensions means no scaling basis exists, so dividing by it
            // would be meaningless.
            if (p_Form == null || p_Form.CurrentAutoScaleDimensions.IsEmpty)
            {
                p_XScaleFactor = 1;
                p_YScaleFactor = 1;
                return;
            }

            if (p_Form.AutoScaleMode == AutoScaleMode.Font)
            {
                // The Font ratios divide by 6 and 13; for example dimensions of 7 by 15 give
                // factors of about 1.167 and 1.154.
                p_XScaleFactor = p_Form.CurrentAutoScaleDimensions.Width / 6;
                p_YScaleFactor = p_Form.CurrentAutoScaleDimensions.Height / 13;
            }
            else if (p_Form.AutoScaleMode == AutoScaleMode.Dpi)
            {
                // Dpi mode is measured against 96 DPI, so 120 by 120 gives 1.25 for both axes.
                p_XScaleFactor = p_Form.CurrentAutoScaleDimensions.Width / 96;
                p_YScaleFactor = p_Form.CurrentAutoScaleDimensions.Height / 96;
            }
            else
            {
                p_XScaleFactor = 1;
                p_YScaleFactor = 1;
            }
        }
        /// <summary>
        /// Asks the display for its real DPI instead of reading a form; versions below 6 keep
        /// factors of 1.
        /// </summary>
        public static void SetScaleFactor(ref float p_XScaleFactor, ref float p_YScaleFactor)
        {
            if (WindowsVersion_IsVistaOrLater() == false)
            {
                p_XScaleFactor = 1;
                p_YScaleFactor = 1;
            }
            else
            {
                // Marks the process DPI-aware before reading the device context, so Windows
                // reports the real DPI rather than a scaled 96; this also changes how the whole
                // process is scaled from then on.
                SetProcessDPIAware();
                var desktop = (IntPtr)CreateDC("DISPLAY", IntPtr.Zero, IntPtr.Zero, IntPtr.Zero);
                // Division by 96.0 keeps the fraction: 144 pixels per inch gives 1.5.
                p_XScaleFactor = (float)(GetDeviceCaps(desktop, LOGPIXELSX) / 96.0);
                p_YScaleFactor = (float)(GetDeviceCaps(desktop, LOGPIXELSY) / 96.0);
                // The device context is deleted at once because it is only needed for the two
                // readings.
                DeleteDC(desktop);
            }
        }

        /// <summary>
        /// Tests full monitor bounds, not working areas; Rectangle.Contains includes the left and
        /// top edges but excludes the right and bottom, so (1920,0) is outside a 1920-wide screen
        /// at the origin.
        /// </summary>
        public static bool ScreensContains(Point p_Location)
        {
            bool blnExist = false;
            foreach (Screen objScreen in Screen.AllScreens)
            {
                if (objScreen.Bounds.Contains(p_Location))
                {
                    blnExist = true;
                    break;
                }
            }
            return blnExist;
        }

        /// <summary>
        /// Pulls a form back using widths and heights only: the screen holding the form gives one
        /// band, and the primary working area's width or height marks where a second band begins.
        /// </summary>
        public static void FitFormInScreen(ref Form p_Form)
        {

            Rectangle clsScreenRect = Screen.GetWorkingArea(p_Form);
            // SystemInformation.WorkingArea is the primary monitor's working area, used below as
            // the offset of a second screen.
            Rectangle clsScreenFullRect = SystemInformation.WorkingArea;

            // Dans le cas ou le centrage de la fenetre est mauvais
            if (p_Form.Left < 0)
            {
                // The test reduces to Left + Width > 0: a form partly on the positive side snaps
                // to 0, while one entirely left of 0 stays where it is.
                if (clsScreenRect.Width + p_Form.Left + p_Form.Width > clsScreenRect.Width)
                {
                    p_Form.Left = 0;
                }
            }
            else if (p_Form.Left > clsScreenFullRect.Width)
            {
                // Only for a form starting past the primary width: if its right edge goes beyond
                // the two widths added together, it is moved so its right edge lands exactly
                // there.
                if (p_Form.Left + p_Form.Width > clsScreenFullRect.Width + clsScreenRect.Width)
                {
                    p_Form.Left = clsScreenFullRect.Width + clsScreenRect.Width - p_Form.Width;
                }
            }
            else if (p_Form.Left + p_Form.Width > clsScreenRect.Width)
            {
                // With a 1920-wide screen, a 400-wide form at Left 1800 moves to Left 1520.
                p_Form.Left = clsScreenRect.Width - p_Form.Width;
            }

            //'TOP 
            if (p_Form.Top < 0)
            {
                // Same reduction as for Left: Top + Height > 0 snaps the form to Top 0.
                if (clsScreenRect.Height + p_Form.Top + p_Form.Height > clsScreenRect.Height)
                {
                    p_Form.Top = 0;
                }
            }
            else if (p_Form.Top > clsScreenFullRect.Height)
            {
                if (p_Form.Top + p_Form.Height > clsScreenFullRect.Height + clsScreenRect.Height)
                {
                    p_Form.Top = clsScreenFullRect.Height + clsScreenRect.Height - p_Form.Height;
                }
            }
            else if (p_Form.Top + p_Form.Height > clsScreenRect.Height)
            {
                p_Form.Top = clsScreenRect.Height - p_Form.Height;
            }
        }

        /// <summary>
        /// Returns the first monitor whose bounds contain the point, or null when the point lies
        /// between or outside all monitors.
        /// </summary>
        public static Screen GetScreens(Point p_Location)
        {
            Screen myscreen = null;
            foreach (Screen objScreen in Screen.AllScreens)
            {
                if (objScreen.Bounds.Contains(p_Location))
                {
                    myscreen = objScreen;
                    break;
                }
            }
            return myscreen;
        }

        /// <summary>
        /// Finds the monitor from the form's top-left corner only, then clamps the form inside that
        /// monitor's full bounds, taskbar included.
        /// </summary>
        public static void FitFormInCurrentScreen(ref Form p_Form)
        {

            Rectangle objScreenRec;
            Screen myscreen = GetScreens(p_Form.Location);
            if (myscreen == null)
            {
                // With no monitor under the corner, the form is clamped to the rectangle spanning
                // all working areas instead.
                objScreenRec = GetFullBounds();
            }
            else
            {
                objScreenRec = myscreen.Bounds;
            }

            // The left-edge test wins over the right-edge test; a form wider than the screen is
            // moved so its right edge fits, which pushes its left edge past the screen's left.
            if (p_Form.Left < objScreenRec.Left)
            {
                p_Form.Left = objScreenRec.Left;
            }
            else if (p_Form.Right > objScreenRec.Right)
            {
                p_Form.Left = objScreenRec.Right - p_Form.Width;
            }

            //'TOP 
            if (p_Form.Top < objScreenRec.Top)
            {
                p_Form.Top = objScreenRec.Top;
            }
            else if (p_Form.Bottom > objScreenRec.Bottom)
            {
                p_Form.Top = objScreenRec.Bottom - p_Form.Height;
            }
        }

        /// <summary>
        /// Builds one rectangle covering every monitor's working area by growing each side as
        /// needed.
        /// </summary>
        public static Rectangle GetFullBounds()
        {
            // Rectangle.Empty sits at the origin, so the result always includes point (0,0) as
            // well as every working area.
            Rectangle objScreenRec = Rectangle.Empty;

            foreach (Screen objScreen in Screen.AllScreens)
            {
                // Growing to the left keeps the right edge fixed: width is taken from the old
                // right before X moves.
                if (objScreenRec.Left > objScreen.WorkingArea.Left)
                {
                    // Example: areas (0,0,1920,1040) and (-1280,0,1280,984) give
                    // (-1280,0,3200,1040).
                    objScreenRec.Width = objScreenRec.Right - objScreen.WorkingArea.Left;
                    objScreenRec.X = objScreen.WorkingArea.Left;
                }

                if (objScreenRec.Top > objScreen.WorkingArea.Top)
                {
                    objScreenRec.Height = objScreenRec.Bottom - objScreen.WorkingArea.Top;
                    objScreenRec.Y = objScreen.WorkingArea.Top;
                }

                if (objScreenRec.Right < objScreen.WorkingArea.Right)
                {
                    objScreenRec.Width = objScreen.WorkingArea.Right - objScreenRec.X;
                }

                if (objScreenRec.Bottom < objScreen.WorkingArea.Bottom)
                {
                    objScreenRec.Height = objScreen.WorkingArea.Bottom - objScreenRec.Y;
                }
            }

            return objScreenRec;
        }

        /// <summary>
        /// Values of 6 or more count, including the 99 that SupportedWindowsVersion returns for an
        /// unknown minor version.
        /// </summary>
        public static bool WindowsVersion_IsVistaOrLater()
        {
            // Major versions other than 5 and 6 map to 0 below, so they report false here.
            return SupportedWindowsVersion() >= 6;
        }

        /// <summary>
        /// Maps the reported platform and version to a small code: 0 for old or unmatched systems,
        /// 5 for 5.1 and 5.2, 6 to 8 for 6.0 to 6.2, and 99 for an unknown minor version.
        /// </summary>
        public static short SupportedWindowsVersion()
        {//origine : http://msdn.microsoft.com/en-us/library/ms724834(VS.85).aspx

            var os = Environment.OSVersion;
            switch (os.Platform)
            {
                case PlatformID.Win32Windows:
                    return 0;
                case PlatformID.Win32NT:
                    switch (os.Version.Major)
                    {
                        case 5:
                            switch (os.Version.Minor)
                            {
                                case 0:
                                    return 0; //Windows 2000
                                case 1:
                                    return 5; //Windows XP
                                case 2:
                                    return 5; //Windows 2003 Server
                                default:
                                    return 99;
                            }
                        case 6:
                            switch (os.Version.Minor)
                            {
                                case 0:
                                    return 6; //Vista or Windows 2008 Server
                                case 1:
                                    return 7; //Windows 7
                                case 2:
                                    return 8; //Windows 8.0 or Windows 2012 Server
                                default:
                                    return 99;
                            }
                    }
                    // Reached only for a major version other than 5 or 6, so it falls through to
                    // return 0.
                    break;
            }

            return 0;
        }

        /// <summary>
        /// Joins the detected framework versions with "; ", for example "v2.0.50727; v3.0; v3.5;
        /// v4.8".
        /// </summary>
        public static string FrameworkVersion_List()
        {
            string str_old_version = "v0";
            string strTexteDetail = "";
            Dictionary<string, string> dicFramework;
            bool isValide;

            dicFramework = new Dictionary<string, string>();
            // Each value is the registry subkey or marker passed to FrameworkVersion_IsDetected;
            // the key is only used for the v4 duplicate test.
            dicFramework.Add("v1.1", "v1.1.4322"); //NET1.1 Framkework
            dicFramework.Add("v2", "v2.0.50727");
            dicFramework.Add("v3", "v3.0");
            dicFramework.Add("v3.5", "v3.5");
            dicFramework.Add("v4.5", "v4.5");
            dicFramework.Add("v4 Full", @"v4\Full");
            dicFramework.Add("v4", @"v4\Client");

            string strDetail = "";
            foreach (KeyValuePair<string, string> wkill in dicFramework)
            {
                // strDetail is reset for each entry because the detection call may overwrite it
                // through ref.
                strDetail = wkill.Value;
                if (FrameworkVersion_IsDetected(ref strDetail))
                {
                    isValide = true;
                    //++2018.10 - Possibilité d'avoir la v4 et la v4 Client
                    if (wkill.Key.Substring(0, 2) == "v4" && str_old_version.Substring(0, 2) == "v4")
                    {
                        isValide = false;
                    }

                    if (isValide)
                    {
                        if (strTexteDetail.Length > 0) strTexteDetail = strTexteDetail + @"; ";
                        strTexteDetail = strTexteDetail + strDetail;
                        // Only accepted entries update the previous key, so skipped v4 entries do
                        // not affect the test.
                        str_old_version = wkill.Key;
                    }
                }
            }

            return strTexteDetail;
        }

        /// <summary>
        /// Utiliser les fonctions "FrameworkVersion_x_xx_IsDetected" pour s'assurer du redistribuable attendu
        /// e. g: .Net Framework "v4.0\Client", "v4.5"...
        /// </summary>
        /// <param name="p_Version"></param>
        /// <returns></returns>
        public static bool FrameworkVersion_IsDetected(ref string p_Version)
        {
            // Reads from HKEY_LOCAL_MACHINE under the NDP key, picking the subkey and value name
            // by the requested version.
            ClaRegistryBase objRegistre = new ClaRegistryBase();
            string strCheminRegistre = @"SOFTWARE\Microsoft\NET Framework Setup\NDP\";
            string strBranche = "";
            string strVersionRelease = "";
            string strRetour = "";

            // Version 3.0 keeps its flag in a Setup subkey under the name InstallSuccess.
            if (p_Version == "v3.0")
            {
                //For .Net Framework 3.0
                strBranche = strCheminRegistre + p_Version + @"\Setup";
                string cvName = "InstallSuccess";
                string cvValueDefault = "";
                strRetour = objRegistre.ReadValue(Microsoft.Win32.Registry.LocalMachine, strBranche, cvName, cvValueDefault);
            }
            else if (p_Version == "v4.5")
            {
                //For .Net Framework 4.5 and later
                strBranche = strCheminRegistre + @"v4\Full";
                string cvName = "Release";
                string cvValueDefault = "0";
                // The default of "0" makes a missing Release value read as not installed.
                strVersionRelease = objRegistre.ReadValue(Microsoft.Win32.Registry.LocalMachine, strBranche, cvName, cvValueDefault);

                if (strVersionRelease == "0")
                {
                    strRetour = "0";
                }
                else
                {
                    strRetour = "1";
                    // The caller's string is replaced by a named version, such as "v4.7.2", which
                    // is what FrameworkVersion_List prints.
                    p_Version = FrameworkVersion_45_et_suivantes(strVersionRelease);
                }
            }
            else
            { //For the other .Net Framework versions

                // For any other input, such as "v2.0.50727" or @"v4\Full", the value is used
                // directly as the subkey.
                strBranche = strCheminRegistre + p_Version;
                string cvName = "Install";
                string cvValueDefault = "";
                strRetour = objRegistre.ReadValue(Microsoft.Win32.Registry.LocalMachine, strBranche, cvName, cvValueDefault);
            }

            // Only the exact string "1" counts as installed; an empty or different value gives
            // false.
            return (strRetour == "1");
        }

        /// <summary>
        /// Thresholds are checked from highest to lowest and the first one the key reaches wins, so
        /// 500000 gives "v4.7.2".
        /// </summary>
        private static string FrameworkVersion_45_et_suivantes(string p_StrReleaseKey)
        {
            Int32 intReleaseKeyDWord = 0;

            if (Int32.TryParse(p_StrReleaseKey, out intReleaseKeyDWord) == false)
            {
                // A value that is not an integer returns this text rather than a version.
                return "? The register cannot be read.";
            }
            else if (intReleaseKeyDWord >= 528050) { return "v4.8+"; }
            else if (intReleaseKeyDWord >= 528040) { return "v4.8"; }
            else if (intReleaseKeyDWord >= 461808) { return "v4.7.2"; }
            else if (intReleaseKeyDWord >= 461308) { return "v4.7.1"; }
            else if (intReleaseKeyDWord >= 460798) { return "v4.7"; }
            else if (intReleaseKeyDWord >= 394802) { return "v4.6.2"; }
            else if (intReleaseKeyDWord >= 394254) { return "v4.6.1"; }
            else if (intReleaseKeyDWord >= 393295) { return "v4.6"; }
            else if (intReleaseKeyDWord >= 379893) { return "v4.5.2"; }
            else if (intReleaseKeyDWord >= 378675) { return "v4.5.1"; }
            else if (intReleaseKeyDWord >= 378389) { return "v4.5"; }
            //If things are working then the code should never get this far, but in case something 
            //goes wrong we'll check for  lower version numbers
            else { return "v4.5 ???"; }
        }

        /// <summary>
        /// Reads the Install flag of the v4 Full subkey directly.
        /// </summary>
        public static bool FrameworkVersion_4_Full_IsDetected()
        {
            string strVersion = @"v4\Full";
            return FrameworkVersion_IsDetected(ref strVersion);
        }

        /// <summary>
        /// Récupère le status d'un service Windows <para/>
        /// S'assurer de l'orthographe pour récupérer un status.
        /// </summary>
        /// <param name="p_ServiceName"></param>
        /// <returns></returns>
        public static string GetServiceStatus(string p_ServiceName)
        {
            string strRetour = "Not found";
            ServiceController[] lstsrvcs = ServiceController.GetServices();
            foreach (ServiceController srvc in lstsrvcs)
            {
                if (String.Compare(srvc.ServiceName, p_ServiceName, true) == 0) // orthographe!
                {
                    strRetour = srvc.Status.ToString();
                    break;
                }
            }
            return strRetour;

        }

        /// <summary>
        /// Get the StackTrace with Level.
        /// </summary>
        /// <param name="p_ShowLevel1">Add the source Class of the Error.</param>
        /// <param name="p_AddInternalErrorText">Add the text 'Internal Error' and 'Stacktrace :' </param>
        public static string GetStacktrace(bool p_ShowLevel1, bool p_AddInternalErrorText)
        {
            Int32 lintLevelStart;
            String strStacktrace = string.Empty;
            var t = new StackTrace();
            // Frame 0 is this method itself, so starting at 1 shows the direct caller and starting
            // at 2 skips it.
            lintLevelStart = (int)Conversion.Val(Interaction.IIf(p_ShowLevel1, (object)1, 2));
            if (p_AddInternalErrorText) strStacktrace = "Internal error." + Environment.NewLine + "Stacktrace : " + Environment.NewLine;
            try
            {
                // At most ten frames are listed: with start 1 and 30 frames, frames 1 to 10 are
                // used; a short stack stops at its last frame.
                for (Int32 intLevel = lintLevelStart, loopTo = Math.Min(t.FrameCount - 1, lintLevelStart + 9); intLevel <= loopTo; intLevel++)
                    strStacktrace = strStacktrace + t.GetFrame(intLevel).GetMethod().ReflectedType.FullName + @"->" + t.GetFrame(intLevel).GetMethod().ToString() + Environment.NewLine;
            }
            catch (Exception)
            {
            }
            return strStacktrace;
        }

        /// <summary>
        /// Level 0 is this method and 1 its caller; a level outside the stack, or any failure,
        /// returns an empty string.
        /// </summary>
        public static string GetStacktraceMethod(int p_Level)
        {
            string strRetourCourt = string.Empty;
            try
            {
                var t = new StackTrace();
                if ((p_Level >= 0) & (p_Level <= t.FrameCount - 1))
                {
                    strRetourCourt = t.GetFrame(p_Level).GetMethod().ReflectedType.FullName + @"->" + t.GetFrame(p_Level).GetMethod().ToString();
                }
            }
            catch (Exception)
            {
                strRetourCourt = string.Empty;
            }
            return strRetourCourt;
        }
        /// <summary>
        /// Only the Running status returns true; a start pending, stopped or paused service returns
        /// false, the same as a missing one.
        /// </summary>
        public static bool ServiceIsRunning(string p_ServiceName)
        {
            bool blnRetourTrouver = false;
            ServiceController[] lstsrvcs = ServiceController.GetServices();
            foreach (ServiceController srvc in lstsrvcs)
            {
                if (String.Compare(srvc.ServiceName, p_ServiceName, true) == 0) // orthographe!
                {
                    if (srvc.Status != ServiceControllerStatus.Running)
                    {
                        break;
                    }
                    else
                    {
                        blnRetourTrouver = true;
                        break;
                    }
                }
            }
            //Le service n'existe pas ou n'est pas demarré
            return blnRetourTrouver;

        }

        /// <summary>
        /// Looks up the install path that the installer wrote in its uninstall entry, whose key
        /// name is the application name followed by "_is1".
        /// </summary>
        public static string Get_InnoSetup_ApplicationPath(string p_ApplicationName)
        {//telle qu'inscrit par le setup Inno Setup
            string strBranche, strCheminUninstall, strCle, strRetour;

            ClaRegistryBase objRegistre = new ClaRegistryBase();
            strCheminUninstall = "Microsoft\\Windows\\CurrentVersion\\Uninstall\\" + p_ApplicationName + "_is1";
            strCle = "Inno Setup: App Path"; //valeur cherchée
            strRetour = "";

            strBranche = @"Software\" + strCheminUninstall;
            // Four lookups are tried in order, each only if the previous one gave an empty result:
            // machine-wide, machine-wide 32-bit view, then the same two under the current user.
            strRetour = objRegistre.ReadValue(Microsoft.Win32.Registry.LocalMachine, strBranche, strCle, "");

            if (string.IsNullOrEmpty(strRetour))
            {
                //x32 sous W2003x64
                strBranche = @"Software\WOW6432NODE\" + strCheminUninstall;
                strRetour = objRegistre.ReadValue(Microsoft.Win32.Registry.LocalMachine, strBranche, strCle, "");
            }

            if (string.IsNullOrEmpty(strRetour))
            {
                //recherche dans l'autre branche (dans le cas où l'utilisateur n'a pas les droits de lecture de LocalMachine
                strBranche = @"Software\" + strCheminUninstall;
                strRetour = objRegistre.ReadValue(Microsoft.Win32.Registry.CurrentUser, strBranche, strCle, "");
            }

            if (string.IsNullOrEmpty(strRetour))
            {
                //x32 sous W2003x64
                strBranche = @"Software\WOW6432NODE\" + strCheminUninstall;
                strRetour = objRegistre.ReadValue(Microsoft.Win32.Registry.CurrentUser, strBranche, strCle, "");
            }

            // Returns an empty string when none of the four locations holds the value.
            return strRetour;
        }
        /// <summary>
        /// Fast check: no network at all gives false, a server OS gives true, and otherwise one
        /// suitable active adapter is enough.
        /// </summary>
        public static bool IsNetworkAvailable()
        {
            // Vérifier d'abord la disponibilité de base via .NET
            try
            {
                if (!NetworkInterface.GetIsNetworkAvailable())
                {
                    return false;
                }

                // Si c'est un OS serveur, considérer la réseau comme disponible
                if (IsServerVersion())
                {
                    return true;
                }

                var interfaces = NetworkInterface.GetAllNetworkInterfaces();

                // Si aucune interface n'est trouvée, retourner true
                // pour pas rejeter la connexion : évit le faux négatif
                if (interfaces.Length == 0)
                {
                    // An empty interface list counts as available, so the result never becomes
                    // false only because enumeration gave nothing.
                    return true;
                }

                foreach (var ni in interfaces)
                {
                    // An adapter counts only if it is up, is not loopback or tunnel, has no
                    // "virtual" in its description or name in any case, and is not the loopback
                    // adapter.
                    if (ni.OperationalStatus == OperationalStatus.Up &&
                        // Exclure les adaptateurs virtuels communs
                        ni.NetworkInterfaceType != NetworkInterfaceType.Loopback &&
                        ni.NetworkInterfaceType != NetworkInterfaceType.Tunnel &&
                        ni.Description.IndexOf("virtual", StringComparison.OrdinalIgnoreCase) < 0 &&
                        ni.Name.IndexOf("virtual", StringComparison.OrdinalIgnoreCase) < 0 &&
                        !ni.Description.Equals("Microsoft Loopback Adapter", StringComparison.OrdinalIgnoreCase))
                    {
                        return true;
                    }
                }
            }// Dans le cas d'un soucis on assume que c'est OK (VPN etc...)
            catch
            {
                // Any failure, including a WMI error from IsServerVersion, is treated as
                // available.
                return true;
            }

            return false;
        }
        /// <summary>
        /// !!!! Trop lent
        /// Vérifie si au moins une interface réseau physique est connectée et active.
        /// </summary>
        /// <returns>True si Ethernet/Wifi est branché, False dans tous les autres cas</returns>
        public static bool IsNetworkAvailable_WIN32()
        {
            try
            {
                // Requête WMI pour récupérer les adaptateurs réseau
                var searcher = new ManagementObjectSearcher(
                    "SELECT * FROM Win32_NetworkAdapter");

                // Vérif basique .NET d'abord (plus rapide)
                if (!NetworkInterface.GetIsNetworkAvailable())
                {
                    return false;
                }

                // Si c'est un OS serveur, considérer la réseau comme disponible
                if (IsServerVersion())
                {
                    return true;
                }

                foreach (ManagementObject adapter in searcher.Get())
                {
                    // Exclure les adaptateurs virtuels
                    string description = adapter["Description"]?.ToString();
                    // Description filtering ignores case and skips adapters mentioning virtual,
                    // loopback, WAN or debug.
                    if (description != null &&
                        (description.IndexOf("virtual", StringComparison.OrdinalIgnoreCase) >= 0 ||
                        description.IndexOf("Loopback", StringComparison.OrdinalIgnoreCase) >= 0 ||
                        description.IndexOf("WAN", StringComparison.OrdinalIgnoreCase) >= 0 ||
                        description.IndexOf("Debug", StringComparison.OrdinalIgnoreCase) >= 0))
                    {
                        continue;
                    }

                    // Vérifier aussi le nom de l'adaptateur
                    string adapterName = adapter["Name"]?.ToString();
                    // The name test uses Contains, which is case-sensitive, so only a lowercase
                    // "virtual" in the name skips the adapter.
                    if (adapterName != null && adapterName.Contains("virtual"))
                    {
                        continue;
                    }

                    // Vérifier le statut de connexion
                    var connectionStatus = adapter["NetConnectionStatus"];
                    // The first remaining adapter whose connection status matches Connected
                    // returns true; adapters with no status are passed over.
                    if (connectionStatus != null && (eNetWorkConnectionStatus)connectionStatus == eNetWorkConnectionStatus.Connected)
                    {
                        return true;
                    }
                }
            }
            catch (Exception)
            {
                return false;
            }

            return false;
        }
        /// <summary>
        /// Détecte si le système actuel est une version serveur de Windows.
        /// </summary>
        /// <returns>True si c'est Windows Server, False si c'est une version client (Windows 10/11)</returns>
        public static bool IsServerVersion()
        {
            // There is no catch here, so a WMI failure reaches the caller.
            using (var searcher = new ManagementObjectSearcher(
                "SELECT * FROM Win32_OperatingSystem"))
            {
                foreach (var os in searcher.Get())
                {
                    // ProductType:
                    // 1 = Client (Windows 10/11 & co)
                    // 2 = Domain Controller (Windows Server)
                    // 3 = Server (Windows Server)
                    return (UInt32)((ManagementObject)os).GetPropertyValue("ProductType") != 1;
                }
            }

            return false;
        }

        /// <summary>
        /// Reports working set, private and virtual memory of the current process in whole
        /// megabytes; any failure returns an empty string.
        /// </summary>
        public static string Get_ApplicationProcess_MemoryUsed()
        {
            String strRetour = string.Empty;
            try
            {
                Process currentProcess = Process.GetCurrentProcess();
                //Récupération des différentes mémoire utilisés par le client
                int intPhysicalMemory = Convert_Bytes_To_Megabytes(currentProcess.WorkingSet64);
                int intPrivateMemory = Convert_Bytes_To_Megabytes(currentProcess.PrivateMemorySize64);
                int intVirtualMemory = Convert_Bytes_To_Megabytes(currentProcess.VirtualMemorySize64);
                strRetour = string.Format("Process Memory : Physical= {0} Mo; Private= {1} Mo; Virtual= {2} Mo", intPhysicalMemory, intPrivateMemory, intVirtualMemory);
            }
            catch
            {
            }

            return strRetour;
        }

        /// <summary>
        /// Divides by 1024 twice and rounds down: 5,242,880 bytes give 5 and 1,572,864 bytes (1.5
        /// MB) give 1.
        /// </summary>
        public static int Convert_Bytes_To_Megabytes(long p_value)
        {//Convertiseur bytes Megabytes
            return (int)Math.Round(Math.Floor((p_value / 1024f) / 1024f));
        }

    }
}
