/*
 * Holds one colour with its RGB value, picker coordinates, an order number and a usage count
 * raised each time it is selected, and builds solid or hatched brushes from it.
 */
using System.Drawing;

namespace CalreVo.Kernel
{
    public class claCouleur
    {
        /// <summary>
        /// Color.FromArgb with three components makes an opaque colour and throws ArgumentException
        /// for any component outside 0 to 255.
        /// </summary>
        public claCouleur(short R, short V, short B, short PickerX, short PickerY)
        {
            _Color = Color.FromArgb(R, V, B);
            _ARGB = _Color.ToArgb();
            _PickerX = PickerX;
            _PickerY = PickerY;
            _NumeroOrdre = 0;
            _NbUtilisation = 0;
        }

        public claCouleur(short R, short V, short B, short PickerX, short PickerY, short NumeroOrdre)
        {
            _Color = Color.FromArgb(R, V, B);
            _ARGB = _Color.ToArgb();
            _PickerX = PickerX;
            _PickerY = PickerY;
            _NumeroOrdre = NumeroOrdre;
            _NbUtilisation = 0;
        }

        /// <summary>
        /// Builds the colour from a packed ARGB value; picker coordinates, order number and usage
        /// count stay 0.
        /// </summary>
        public claCouleur(int ARGB)
        {
            _ARGB = ARGB;
            _Color = Color.FromArgb(_ARGB);
        }

        public int ARGB
        {
            get { return _ARGB; }
        }

        public Color Color
        {
            get { return _Color; }
        }

        public short PickerX
        {
            get { return _PickerX; }
        }

        public short PickerY
        {
            get { return _PickerY; }
        }

        public bool Selected
        {
            get { return _Selected; }
            // Setting true adds one use every time, even when already selected, so three true
            // assignments give 3. Setting false resets the count to 0.
            set
            {
                if (value)
                {
                    _NbUtilisation = _NbUtilisation + 1;
                }

                else
                {
                    _NbUtilisation = 0;
                }

                _Selected = value;
            }
        }

        public bool IsBaseColor
        {
            get { return _IsBaseColor; }
            set { _IsBaseColor = value; }
        }

        public short NumeroOrdre
        {
            get { return _NumeroOrdre; }
            set { _NumeroOrdre = value; }
        }

        public int NbUtilisation
        {
            get { return _NbUtilisation; }
        }

        /// <summary>
        /// -1 gives a solid brush. Any other value is cast to HatchStyle, drawn black over this
        /// colour, and a value the HatchBrush constructor rejects falls back to solid. The caller
        /// owns the returned brush.
        /// </summary>
        public Brush GetBrush(int p_Motif)
        {
            Brush wBrush;
            if (p_Motif == -1)
            {
                wBrush = new SolidBrush(_Color);
            }
            else
            {
                try
                {
                    wBrush = new System.Drawing.Drawing2D.HatchBrush((System.Drawing.Drawing2D.HatchStyle)p_Motif, Color.Black, _Color);
                }
                catch
                {
                    wBrush = new SolidBrush(_Color);
                }

            }

            return wBrush;
        }

        private int _ARGB;
        private short _PickerX;
        private short _PickerY;
        private bool _Selected;
        private bool _IsBaseColor;
        private Color _Color;
        private short _NumeroOrdre;
        private int _NbUtilisation;

    }
}
