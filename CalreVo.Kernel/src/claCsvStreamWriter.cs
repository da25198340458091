/*
 * Writes a delimited text file one row at a time. Callers add values to an in-memory row with the
 * typed AddValue overloads, then call NewLine to join that row with the separator and write it
 * out. Close writes any row still pending and releases the file. Number formatting follows
 * DecimalPointIsComma, which the constructor sets from the separator, while strings are quoted or
 * have their separator replaced according to ReplaceSeparatorInValues.
 */
using System;
using System.IO;
using System.Text;
using System.Collections.Generic;

namespace CalreVo.Kernel
{
    public class claCsvStreamWriter
    {
        /// <summary>
        /// Target file path, kept only so the Path property can report it.
        /// </summary>
        string _Path;
        /// <summary>
        /// Open writer created by the constructor; Close sets it to null, and after that NewLine
        /// drops rows without writing them.
        /// </summary>
        StreamWriter _oSW;
        string _Separator;
        string _SeparatorReplacement;
        bool _ReplaceSeparatorInValues;
        bool _ExtraLineEndSeparator;
        Encoding _Encoding;
        /// <summary>
        /// Culture used only for decimal and double values; int, long and bool values use the
        /// thread's current culture instead.
        /// </summary>
        System.Globalization.CultureInfo _CultureInfo;
        /// <summary>
        /// Values of the current row, already formatted and escaped; NewLine empties it.
        /// </summary>
        private List<string> _Row;

        public object Path
        {
            get
            {
                return _Path;
            }
        }

        public string Separator
        {
            get
            {
                return _Separator;
            }
            set
            {
                _Separator = value;
            }
        }

        public string SeparatorReplacement
        {
            get { return _SeparatorReplacement; }
            set { _SeparatorReplacement = value; }
        }

        public bool ReplaceSeparatorInValues
        {
            get { return _ReplaceSeparatorInValues; }
            set { _ReplaceSeparatorInValues = value; }
        }

        /// <summary>
        /// When saving CSV, add a copy of the separator at end of each line. This will generate as many empty columns as header columns.
        /// This can be usefull for saving as Excel format because some software have issue to open a CSV with empty columns in the middle.
        /// </summary>
        public bool ExtraLineEndSeparator
        {
            get { return _ExtraLineEndSeparator; }
            set { _ExtraLineEndSeparator = value; }
        }

        public System.Text.Encoding Encoding
        {
            get { return _Encoding; }
        }
        /// <summary>
        /// The getter reports true whenever the culture is anything other than the invariant
        /// instance, not only the French one set here.
        /// </summary>
        public bool DecimalPointIsComma
        {
            get
            {
                return !(_CultureInfo == System.Globalization.CultureInfo.InvariantCulture);
            }
            set
            {
                if (value)
                {
                    // French formatting writes 3.5 as "3,5", so a semicolon separator never
                    // collides with the decimal separator.
                    _CultureInfo = System.Globalization.CultureInfo.CreateSpecificCulture("fr-FR");
                }
                else
                {
                    _CultureInfo = System.Globalization.CultureInfo.InvariantCulture;
                }
            }
        }


        /// <summary>
        /// Defaults to a semicolon separator, which also turns on comma decimals. Encoding.UTF8
        /// writes a byte-order mark at the start of a file it creates.
        /// </summary>
        public claCsvStreamWriter(string p_Path, bool p_Append = false) : this(p_Path, ";", Encoding.UTF8, p_Append)
        {


        }

        public claCsvStreamWriter(string p_Path, Encoding p_Encoding, bool p_Append = false) : this(p_Path, ";", p_Encoding, p_Append)
        {


        }
        public claCsvStreamWriter(string p_Path, string p_Separator, bool p_Append = false) : this(p_Path, p_Separator, Encoding.UTF8, p_Append)
        {

        }

        public claCsvStreamWriter(string p_Path, string p_Separator, Encoding p_Encoding, bool p_Append = false)
        {
            _Path = p_Path;
            _Separator = p_Separator;
            _Encoding = p_Encoding;
            _SeparatorReplacement = "_";
            _ReplaceSeparatorInValues = false;
            _ExtraLineEndSeparator = false;
            // The decimal style is chosen once, here; changing Separator later does not change it.
            if (p_Separator == ";")
            {
                DecimalPointIsComma = true;
            }
            else
            {
                DecimalPointIsComma = false;
            }
            // With p_Append false, an existing file is overwritten; with true, rows are added
            // after its current content.
            _oSW = new StreamWriter(p_Path, p_Append, p_Encoding);
            _Row = new List<string>();
        }

        ~claCsvStreamWriter()
        {
        }

        /// <summary>
        /// This is a laizy AddValue which will get the AddValue function corresponding to the type (long, integer, decimal, double, string, boolean, dataset...)
        /// </summary>
        /// <param name="Value"></param>
        public void AddValue(object Value)
        {

            // Dispatches on the runtime type so that boxed values, such as those read from a data
            // row, get the same formatting as the typed overloads. DBNull becomes an empty field;
            // byte and short are widened to int; any type not listed falls back to ToString and is
            // escaped as a string.
            if (Value is System.DBNull)
            {
                _Row.Add("");
            }
            else if (Value is int || Value is byte || Value is short)
            {
                AddValue(Convert.ToInt32(Value));
            }
            else if (Value is long)
            {
                AddValue(Convert.ToInt64(Value));
            }
            else if (Value is decimal)
            {
                AddValue(Convert.ToDecimal(Value));
            }
            else if (Value is double)
            {
                AddValue(Convert.ToDouble(Value));
            }
            else if (Value is bool)
            {
                AddValue(Convert.ToBoolean(Value));
            }
            else if (Value is System.DateTime)
            {
                AddValue(Convert.ToDateTime(Value));
            }
            else
            {
                AddValue(Value.ToString());
            }
        }
        public void AddValue(int Value)
        {
            _Row.Add(Value.ToString());
        }

        public void AddValue(long Value)
        {
            _Row.Add(Value.ToString());
        }
        public void AddValue(decimal Value)
        {
            _Row.Add(Value.ToString(_CultureInfo));
        }
        public void AddValue(double Value)
        {
            _Row.Add(Value.ToString(_CultureInfo));
        }
        public void AddValue(bool Value)
        {
            _Row.Add(Value.ToString());
        }
        public void AddValue(System.DateTime Value)
        {
            AddDate(Value, true);
        }
        public void AddDate(DateTime Value, bool p_DateAndTime)
        {
            if (p_DateAndTime)
            {
                // Quoted literals keep the dash and colon fixed, so the result does not depend on
                // culture, for example "2024-03-05 14:07:09".
                _Row.Add(Value.ToString("yyyy'-'MM'-'dd HH':'mm':'ss"));
            }
            else
            {
                _Row.Add(Value.ToString("yyyy'-'MM'-'dd"));
            }
        }
        /// <summary>
        /// When ReplaceSeparatorInValues is on, each separator is replaced and nothing is quoted,
        /// even if the value holds line breaks. Otherwise a value is quoted when it contains the
        /// separator, CR or LF, or both starts and ends with a double quote. Quotes inside it are
        /// doubled, so a;"b" becomes "a;""b""".
        /// </summary>
        public void AddValue(string Value)
        {
            if (_ReplaceSeparatorInValues)
            {
                _Row.Add(Value.Replace(_Separator, _SeparatorReplacement));
            }
            else if (Value.Contains(_Separator) || Value.Contains("\n") || Value.Contains("\r") || (Value.StartsWith("\"") && Value.EndsWith("\"")))
            {
                _Row.Add("\"" + Value.Replace("\"", "\"\"") + "\"");
            }
            else
            {
                _Row.Add(Value);
            }
        }

        /// <summary>
        /// A row with no values writes nothing, so calling NewLine twice in a row does not produce
        /// a blank line.
        /// </summary>
        public void NewLine()
        {
            if (_oSW != null && _Row.Count > 0)
            {
                string l_Text = string.Join(_Separator, _Row.ToArray());
                if (_ExtraLineEndSeparator)
                {
                    // With three values and ";" the line becomes a;b;c; which adds one trailing
                    // empty column.
                    l_Text += _Separator;
                }
                _oSW.WriteLine(l_Text);
            
            }
            _Row.Clear();
        }

        public void Close()
        {
            // Flushes a row that was added but not ended with NewLine, so its values are not lost.
            if (_Row.Count > 0)
            {
                NewLine();
            }
            if (_oSW != null)
            {
                _oSW.Close();
                _oSW.Dispose();
                _oSW = null;
            }
        }
    }
}
