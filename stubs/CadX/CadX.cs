// Stand-in for CADXLib.CadX, the COM automation class of the CAD system that the service's claCadX.vb drives
// (the CAD system is a host program, not rebuilt here). Only the members claCadX calls exist.
// A design file is read as text: one "CODE=value" line per design code (numeric codes such as
// #NDESIGNS or L, text codes such as #W$ or BDD$, user fields such as DBREC.USRFD.NUM, REVISION),
// "BOARD <code>=<description>" lines for the boards SetBoardByCode knows, and a "[n]" line that
// starts the codes of embedded design n.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Globalization;
using System.IO;

namespace CADXLib
{
    public class CadX
    {
        // Return codes of the CAD interface (claCadX.vb lists the same values).
        protected const short SUCCESS = 0;
        protected const short INVALIDDATA = 3;
        protected const short CODEUNKNOWN = 4;
        protected const short DESIGNNOTOPEN = 5;

        private string _DesignPath = "";
        private readonly List<Dictionary<string, string>> _Blocs = new List<Dictionary<string, string>>();
        private Dictionary<string, string> _Boards = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        private Dictionary<string, string> _Courant;
        private string _ErrorMsg = "";
        private int _InteractiveMode;

        public string GetErrorMsg => _ErrorMsg;

        public void SetInteractiveMode(int p_Mode)
        {
            _InteractiveMode = p_Mode;
        }

        public void GetCADVersion(ref string p_Version)
        {
            p_Version = "CADXLib stand-in " + typeof(CadX).Assembly.GetName().Version;
        }

        /// <summary>0 when the design file exists and has been read; INVALIDDATA otherwise.</summary>
        public short OpenDesign(string p_Path, bool p_ReadOnly)
        {
            CloseDesign();
            if (!File.Exists(p_Path))
                return f_Erreur(INVALIDDATA, "Design not found: " + p_Path);

            var l_Bloc = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            _Blocs.Add(l_Bloc);
            foreach (string l_Ligne in File.ReadAllLines(p_Path))
            {
                string l_Texte = l_Ligne.Trim();
                if (l_Texte.StartsWith("[") && l_Texte.EndsWith("]"))
                {
                    l_Bloc = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
                    _Blocs.Add(l_Bloc);
                    continue;
                }
                int l_Egal = l_Texte.IndexOf('=');
                if (l_Egal <= 0) continue;
                string l_Code = l_Texte.Substring(0, l_Egal).Trim();
                string l_Valeur = l_Texte.Substring(l_Egal + 1).Trim();
                if (l_Code.StartsWith("BOARD ", StringComparison.OrdinalIgnoreCase))
                    _Boards[l_Code.Substring(6).Trim()] = l_Valeur;
                else
                    l_Bloc[l_Code] = l_Valeur;
            }
            _DesignPath = p_Path;
            _Courant = _Blocs[0];
            _ErrorMsg = "";
            return SUCCESS;
        }

        public void CloseDesign()
        {
            _DesignPath = "";
            _Blocs.Clear();
            _Boards = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            _Courant = null;
        }

        /// <summary>1 for a single design (ARD), 3 for a manufacturing design (MFG).</summary>
        public void GetDesignType(ref int p_Type)
        {
            p_Type = _DesignPath.EndsWith(".MFG", StringComparison.OrdinalIgnoreCase) ? 3 : (_Courant == null ? 0 : 1);
        }

        public string GetDesignRevision()
        {
            return _Courant != null && _Blocs[0].TryGetValue("REVISION", out string l_Rev) ? l_Rev : "";
        }

        /// <summary>Positions the codes on embedded design n (1-based).</summary>
        public short SetCodeForEmbDesign(int p_Numero, bool p_Actif)
        {
            if (_Courant == null) return f_Erreur(DESIGNNOTOPEN, "No design open");
            if (p_Numero < 1 || p_Numero >= _Blocs.Count)
                return f_Erreur(INVALIDDATA, "No embedded design " + p_Numero);
            _Courant = p_Actif ? _Blocs[p_Numero] : _Blocs[0];
            return SUCCESS;
        }

        public void SetNumericVariable(string p_Code, double p_Valeur)
        {
            if (_Courant != null) _Courant[p_Code] = p_Valeur.ToString(CultureInfo.InvariantCulture);
        }

        public void SetTextVariable(string p_Code, string p_Valeur)
        {
            if (_Courant != null) _Courant[p_Code] = p_Valeur;
        }

        /// <summary>0 when the board is known: BRD$ and BDD$ take its code and description.</summary>
        public short SetBoardByCode(string p_Code)
        {
            if (_Courant == null) return f_Erreur(DESIGNNOTOPEN, "No design open");
            if (!_Boards.TryGetValue(p_Code ?? "", out string l_Libelle))
                return f_Erreur(CODEUNKNOWN, "Board not found: " + p_Code);
            _Courant["BRD$"] = p_Code;
            _Courant["BDD$"] = l_Libelle;
            return SUCCESS;
        }

        public void RebuildDesign(int p_Mode)
        {
        }

        public void SetOverlayClass(short p_Classe, int p_Visible)
        {
            if (_Courant != null) _Courant["OVERLAY(" + p_Classe + ")"] = p_Visible.ToString();
        }

        public void PlotDesign()
        {
        }

        public short GetNumericCode(string p_Code, ref double p_Valeur)
        {
            if (_Courant == null) return f_Erreur(DESIGNNOTOPEN, "No design open");
            if (_Courant.TryGetValue(p_Code, out string l_Texte) &&
                double.TryParse(l_Texte, NumberStyles.Float, CultureInfo.InvariantCulture, out double l_Valeur))
            {
                p_Valeur = l_Valeur;
                return SUCCESS;
            }
            return f_Erreur(CODEUNKNOWN, "Unknown numeric code: " + p_Code);
        }

        public short GetTextCode(string p_Code, ref string p_Valeur)
        {
            if (_Courant == null) return f_Erreur(DESIGNNOTOPEN, "No design open");
            if (_Courant.TryGetValue(p_Code, out string l_Texte))
            {
                p_Valeur = l_Texte;
                return SUCCESS;
            }
            return f_Erreur(CODEUNKNOWN, "Unknown text code: " + p_Code);
        }

        public double ReturnNumericVariable(string p_Code)
        {
            double l_Valeur = 0;
            GetNumericCode(p_Code, ref l_Valeur);
            return l_Valeur;
        }

        public string ReturnTextVariable(string p_Code)
        {
            string l_Valeur = "";
            GetTextCode(p_Code, ref l_Valeur);
            return l_Valeur;
        }

        /// <summary>Writes a PNG of the asked size showing the design's name.</summary>
        public short SaveAsBitmap(int p_Format, string p_Path, int p_Largeur, int p_Hauteur, int p_Zoom,
            int p_Reserve1 = 0, int p_Reserve2 = 0, int p_AvecCotes = 0, int p_Qualite = 100)
        {
            if (_Courant == null) return f_Erreur(DESIGNNOTOPEN, "No design open");
            using (var l_Image = new Bitmap(p_Largeur, p_Hauteur))
            {
                using (var l_Dessin = Graphics.FromImage(l_Image))
                {
                    l_Dessin.Clear(Color.White);
                    l_Dessin.DrawRectangle(Pens.Black, 2, 2, p_Largeur - 5, p_Hauteur - 5);
                    using (var l_Police = new Font(FontFamily.GenericSansSerif, Math.Max(6, p_Hauteur / 20)))
                        l_Dessin.DrawString(Path.GetFileName(_DesignPath), l_Police, Brushes.Black, 4, 4);
                }
                l_Image.Save(p_Path, ImageFormat.Png);
            }
            return SUCCESS;
        }

        private short f_Erreur(short p_Code, string p_Message)
        {
            _ErrorMsg = p_Message;
            return p_Code;
        }
    }
}
