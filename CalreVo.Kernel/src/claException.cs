/*
 * Carries an error message together with optional context: a function name, a formatted error
 * code, or a wrapped system exception. The class keeps a list of messages. The first comes from
 * the constructor and more can be appended with addMessage. Message joins them into one text, and
 * StackTrace reports the wrapped exception's trace when there is one.
 */
using System;
using Microsoft.VisualBasic.CompilerServices;

namespace CalreVo.Kernel
{
    public class claException : System.Exception
    {

        private string _nomFonction;
        private string _Code_Erreur;
        /// <summary>
        /// Ordered messages; it always holds at least the constructor's message, so Message can
        /// read its last entry safely.
        /// </summary>
        private System.Collections.ArrayList _tabMessage;
        private bool _isSystemException;
        private System.Exception _sysException;

        public claException(string p_message, string p_nomFonction) : base(p_message)
        {
            _nomFonction = p_nomFonction;
            _Code_Erreur = "";
            _tabMessage = new System.Collections.ArrayList();
            _tabMessage.Add(p_message);
            _isSystemException = false;
            _sysException = null;

        }

        /// <summary>
        /// Wraps an existing exception. Its message becomes the first entry, and StackTrace later
        /// returns that exception's trace instead of this one's.
        /// </summary>
        public claException(System.Exception p_sysException, string p_nomFonction) : base(p_sysException.Message)
        {
            _nomFonction = p_nomFonction;
            _Code_Erreur = "";
            _tabMessage = new System.Collections.ArrayList();
            _tabMessage.Add(p_sysException.Message);
            _isSystemException = true;
            _sysException = p_sysException;

        }

        public claException(int p_logiciel, int p_domaine, string p_code_erreur, string p_message) : base(p_message)
        {
            _nomFonction = "";
            // The error code is built from the three numeric and code parts by
            // StringTools.Format_Error; the function name stays empty.
            _Code_Erreur = StringTools.Format_Error(p_logiciel, p_domaine, p_code_erreur);
            _tabMessage = new System.Collections.ArrayList();
            _tabMessage.Add(p_message);
            _isSystemException = false;
            _sysException = null;

        }


        public claException(string p_message) : base(p_message)
        {
            _nomFonction = "";
            _Code_Erreur = "";
            _tabMessage = new System.Collections.ArrayList();
            _tabMessage.Add(p_message);
            _isSystemException = false;
            _sysException = null;

        }

        ~claException()
        {
        }

        public object isSystemException
        {
            get
            {
                return _isSystemException;
            }
        }
        public object sysException
        {
            get
            {
                return _sysException;
            }
        }
        public string nomFonction
        {
            get
            {
                return _nomFonction;
            }
        }
        public string Code_Erreur
        {
            get
            {
                return _Code_Erreur;
            }
        }
        /// <summary>
        /// With a single entry this returns the base message. Otherwise it joins every entry but
        /// the last with CRLF and then appends the last, so entries "A", "B", "C" give
        /// "A\r\nB\r\nC". A null last entry is treated as empty.
        /// </summary>
        public override string Message
        {
            get
            {
                string l_message = "";
                if (_tabMessage.Count == 1)
                {
                    return base.Message;
                }
                else
                {
                    int l_i;
                    int loopTo = _tabMessage.Count - 2;
                    for (l_i = 0; l_i <= loopTo; l_i++)
                    {
                        l_message = l_message + (_tabMessage[l_i] + "\r\n");
                    }
                }
                l_message += (_tabMessage[_tabMessage.Count - 1] ?? "");
                return l_message;
            }
        }
        public override string StackTrace
        {
            get
            {
                // For a wrapped exception this returns the inner trace, which shows where the
                // original failure was thrown.
                if (_isSystemException)
                {
                    return _sysException.StackTrace;
                }

                if (base.StackTrace != null)
                {
                    return base.StackTrace;
                }
                else
                {
                    // An exception that was never thrown has no trace; it is reported as empty
                    // rather than null.
                    return "";
                }
            }
        }
        public void addMessage(string p_message)
        {
            _tabMessage.Add(p_message);
        }
        /// <summary>
        /// Indices outside the list return an empty string instead of throwing; index 0 is the
        /// constructor's message.
        /// </summary>
        public string getMessage(int p_indice)
        {
            if (p_indice < 0 || p_indice >= _tabMessage.Count)
            {
                return "";
            }

            return Conversions.ToString(_tabMessage[p_indice]);
        }


    }
}
